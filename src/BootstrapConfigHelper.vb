Imports System.IO

''' <summary>
''' Lectura/escritura del archivo bootstrap en %AppData%\Callavia\.
''' Permite inicializar el servicio de datos y el instalador con la configuración correcta.
''' Formato: Tipo_Base_Datos=SQLITE|CLOUDFIRESTORE y Ruta_Datos_Custom=...
''' </summary>
Public Module BootstrapConfigHelper

    Private Const NOMBRE_ARCHIVO As String = "CallaviaConfigBootstrap.txt"
    Private Const CLAVE_TIPO_BD As String = "Tipo_Base_Datos"
    Private Const CLAVE_RUTA As String = "Ruta_Datos_Custom"

    ''' <summary>Devuelve la ruta completa del archivo bootstrap.</summary>
    Public Function ObtenerRutaArchivoBootstrap() As String
        Dim carpeta = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Callavia")
        Try
            ' A failed folder creation is ignored, so the returned path may point into a folder
            ' that does not exist and later file calls fail there instead.
            If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        Catch
            ' Fallback
        End Try
        Return Path.Combine(carpeta, NOMBRE_ARCHIVO)
    End Function

    ''' <summary>Lee tipoBaseDatos y rutaDatosCustom desde el archivo bootstrap. Si no existe o hay error, devuelve nulos.</summary>
    Public Sub LeerBootstrap(ByRef tipoBaseDatos As String, ByRef rutaDatosCustom As String)
        tipoBaseDatos = Nothing
        rutaDatosCustom = Nothing
        Dim rutaArchivo = ObtenerRutaArchivoBootstrap()
        ' A missing file gives the same result as a read error: both values stay Nothing.
        If Not File.Exists(rutaArchivo) Then Return
        Try
            For Each linea In File.ReadAllLines(rutaArchivo)
                Dim l = If(linea, String.Empty).Trim()
                ' Keys match without regard to case and only at the start of a trimmed line. A
                ' repeated key overrides the earlier one, and other lines are ignored.
                If l.StartsWith($"{CLAVE_TIPO_BD}=", StringComparison.OrdinalIgnoreCase) Then
                    ' The offset skips the key and the "=", so "Tipo_Base_Datos= SQLITE " yields
                    ' "SQLITE".
                    tipoBaseDatos = l.Substring(CLAVE_TIPO_BD.Length + 1).Trim()
                ElseIf l.StartsWith($"{CLAVE_RUTA}=", StringComparison.OrdinalIgnoreCase) Then
                    rutaDatosCustom = l.Substring(CLAVE_RUTA.Length + 1).Trim()
                End If
            Next
        Catch ex As Exception
            ' Ignorar errores de lectura
        End Try
    End Sub

    ''' <summary>Escribe tipoBaseDatos y rutaDatosCustom en el archivo bootstrap.</summary>
    Public Sub EscribirBootstrap(tipoBaseDatos As String, rutaDatosCustom As String)
        Dim rutaArchivo = ObtenerRutaArchivoBootstrap()
        Try
            Dim lineas As New List(Of String) From {
                $"{CLAVE_TIPO_BD}={tipoBaseDatos}",
                $"{CLAVE_RUTA}={rutaDatosCustom}"
            }
            ' This replaces the whole file. A Nothing value is written as "Clave=", which reads
            ' back as an empty string, not Nothing.
            File.WriteAllLines(rutaArchivo, lineas)
        Catch ex As Exception
            ' Ignorar errores de escritura (crítico; el instalador debe leer/guardar directamente)
        End Try
    End Sub

End Module
