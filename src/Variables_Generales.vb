Module Variables_Generales

    '' Variables Generales '''''''''''

    ' Base de datos y Licencia
    Public Business_Id As String
    Public Nit_Empresa As String

    ' Ubicacion de la Empresa
    Public Telefono As String
    Public Ciudad_Empresa As String
    Public Direccion_Empresa As String


    'Rutas
    Public Ruta As String
    Public Ruta_Fondo As String
    Public Ruta_Fondo2 As String
    Public Ruta_Imagen As String

    'Fechas 
    Public Fecha_Inventario As String
    Public Limite_Suscripcion As Date

    ' Colores 
    Public Color_Fondo As Color
    Public Color_Form As Color
    Public Color_Form_Oscuro As Color
    Public Color_Label As Color

    ' Internet Conexion
    Public HayConexionInternet As Boolean = False

    ' Respuestas Generales
    Public Respuesta(6) As Object
    ''' <summary>
    ''' Array bounds are upper indexes, not sizes: Orden has 52 slots (0 to 51) and Respuesta above
    ''' has 7 (0 to 6).
    ''' </summary>
    Public Orden(51) As Object

    Public Mesa As FrmVentas
    Public Nombre_Mesa As String

    ' Nuevas Variables para resolver la migración
    Public Nombre_Pc As String = System.Environment.MachineName.ToUpper

    ' Variables Restaurante
    Public Decimales As String
    Public Domicilio As String
    Public ID_Factura As Integer
    ''' <summary>
    ''' Amounts are whole numbers. Assigning a fractional value rounds it, and halves go to the even
    ''' neighbour, so 2.5 becomes 2.
    ''' </summary>
    Public Total_Factura As Integer
    Public Total_Propina As Integer
    Public Usuario As String

    Public Casilla As Button

    Public Impresora_Factura As String
    Public Impresora_Orden As String
    Public Impresora_Orden_2 As String
    Public Impresora_Tamaño As String
    Public Lugar_Impresion As String
    Public Limite_Impresion As Integer
    Public Limite_Impresion_2 As Integer
    Public Alineacion As Integer
    Public Cantidad_Ordenes As Integer
    Public Extension_Factura As Integer


    ' Callavia Variables Generales 
    Public Hora_Arqueo As Date = "5:00 am"
    Public Restriccion As String = ""

    'Conexiones
    Public Adaptador_Sistema As OleDb.OleDbDataAdapter
    Public Conexion_Datos As OleDb.OleDbConnection
    Public Conexion_Registros As OleDb.OleDbConnection
    Public Conexion_Configuracion As OleDb.OleDbConnection
    Public Conexion_Registros_Auxiliar As OleDb.OleDbConnection
    ' Conexión genérica de datos
    Public Conexion_Data As OleDb.OleDbConnection
    ' Modo de conexión actual ("Win7" o "Modern")
    Public Tipo_Conexion As String
    Public Respaldo_Automatico As Boolean = True
    Public Notificaciones_Activas As Boolean = True

    ''' <summary>
    ''' Two dimensions: 7 rows by 2 columns, indexes 0 to 6 and 0 to 1.
    ''' </summary>
    Public Permiso_Usuario(6, 1) As String
    Public Usuario_Permisos As New DataTable
    Public Lector As OleDb.OleDbDataReader

    ' Permisos
    Public Mesa_Abierta As String = 0
    Public Impresora As String = "Si"
    Public Formato_Impresion As String = "POS"

    ' CALLAVIA PERMISOS

    Public Agrupacion_Ventas As String
    Public Cantidad_Mesas As Integer
    Public Venta_Predeterminada As String
    Public Arqueo_Prioritario As String


    ' Exportación del Sistema
    Public Tabla_Sistema As New DataTable
    Public Comando As New OleDb.OleDbCommand
    Public Instruccion As String = ""
    Public Temporal As String = ""

    ' Tabla de Configuracion
    Public Tabla_Configuracion As New DataTable
    Public Inventario_Realizado As String = "Si"
    Public Arqueo_Realizado As String = "Si"
    ''' <summary>
    ''' The number 0 is converted, so this holds the string "0", as Mesa_Abierta does.
    ''' </summary>
    Public Modo_App As String = 0
    Public Modo_Programa As String = "Restaurante"
    Public Modo_Instalador As String = ""
    Public Carga_Incial_UltimoPaso As String = ""
    Public Pc_Auxiliar As String = "No"

    Public DirectBootV15 As Boolean = False
    Public Nombre_Empresa As String = ""

    ' Callavia Temas
    Public Color_Callavia_Primario As Color = Color.FromArgb(41, 128, 185)
    Public Color_Callavia_Secundario As Color = Color.FromArgb(52, 73, 94)
    Public Color_Callavia_Gris As Color = Color.FromArgb(127, 140, 141)
    Public Color_Callavia_Cancelar As Color = Color.FromArgb(149, 165, 166)
    Public Color_Callavia_Rojo As Color = Color.FromArgb(231, 76, 60)
    Public Tema_Callavia_Actual As TypeDefinitions.CallaviaTema = TypeDefinitions.CallaviaTema.Azul

    ' Callavia Configuración
    Public Nombre_Negocio As String = "Mi Negocio"
    Public Direccion_Negocio As String = "Dirección del Negocio"
    Public Telefono_Negocio As String = "123-456-7890"
    ''' <summary>
    ''' Rates are fractions, not percentages: 0.19D on a base of 10000 gives 1900.
    ''' </summary>
    Public Impuesto_Iva As Decimal = 0.19D
    Public Impuesto_Consumo As Decimal = 0.08D
    Public Alerta_Stock_Bajo As Boolean = True
    Public Tiempo_Sesion As Integer = 30
    Public Modo_Inventario As String = "Tradicional"

    ' API CONFIGURATION
    ' URL configurable para API de Producción y Desarrollo
    Public Const API_URL_PRODUCTION As String = "https://api.pos-cloud.example"
    Public Const API_URL_DEVELOPMENT As String = "http://localhost:5258"

    ' API Mode (Production or Development) - Cambiar aquí para actualizar todas las referencias
    Public API_MODE As String = "Production"

    ''' <summary>
    ''' Opens the three connections in this order. If one fails, the ones after it stay closed and
    ''' the ones before it stay open. Errors are shown to the user and not rethrown, so the caller
    ''' continues either way. Each connection must already be created with its connection string.
    ''' Opening one that is already open raises InvalidOperationException. The first handler matches
    ''' on the message text in English or Spanish; any other wording goes to the general handler.
    ''' </summary>
    Public Sub Conectarse()
        Try
            Conexion_Datos.Open()
            Conexion_Registros.Open()
            Conexion_Configuracion.Open()

        Catch ex As InvalidOperationException When ex.Message.Contains("ACE.OLEDB") _
            OrElse ex.Message.Contains("no está registrado") OrElse ex.Message.Contains("not registered")

            ' El runtime Microsoft Access Database Engine (ACE.OLEDB.12.0) no
            ' esta instalado. Sin él no se puede conectar a la BD legacy de .mdb.
            ' Mensaje claro directo al usuario con acción concreta.
            MsgBox("Callavia Desktop necesita un componente para acceder a la base de datos." & vbCrLf & vbCrLf &
                   "Instale ""Microsoft Access Database Engine 2010"" desde:" & vbCrLf &
                   "https://www.microsoft.com/en-us/download/details.aspx?id=13255" & vbCrLf & vbCrLf &
                   "Descargue la version de 32 bits (AccessDatabaseEngine.exe)." & vbCrLf &
                   "Despues de instalar, reinicie Callavia Desktop." & vbCrLf & vbCrLf &
                   "Nota: este requisito desaparecera en una proxima version cuando la migracion a SQLite este completa.",
                   MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground,
                   "Callavia Desktop — Componente requerido")
        Catch ex As Exception
            ' Cualquier otro error (archivo .mdb bloqueado, ruta incorrecta, etc.)
            MsgBox("No se pudo conectar a la base de datos." & vbCrLf & vbCrLf &
                   "Detalle: " & ex.Message & vbCrLf & vbCrLf &
                   "Verifique que los archivos de datos esten en la ruta correcta.",
                   MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground,
                   "Callavia Desktop — Error de conexion")
        End Try
    End Sub

    ''---------------------- Principio de Funciones Publicas 


    Public Sub GuardarConfiguracion()
    End Sub


    ''---------------------- Final de Funciones Publicas 


End Module
