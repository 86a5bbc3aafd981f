' Runs the sales screen for the current table. On load it themes the controls, fills the client
' lookup, the order grid and the tables, binds the product list, reads print flags and the order
' count, and adapts the layout to app mode and machine role. Each query goes through the shared
' Variables_Generales.Instruccion field, so it is written just before the matching Funciones
' loader call. LlenarGrid reads the Mesa rows for Variables_Generales.Nombre_Mesa and writes their
' total to Variables_Generales.Mesa.Txt_Total. Leaving the product box checks the choice and fills
' price, ID, quantity and stock. Option Compare Text makes = and <> on strings case-insensitive.
Option Compare Text

Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Maps a product name to a printer name for ObtenerImpresoraProducto; the Dictionary uses its
    ''' default ordinal comparer, so lookups stay case-sensitive despite Option Compare Text.
    ''' </summary>
    Private _cacheImpresoraProducto As New Dictionary(Of String, String)()
    Private ReadOnly _tipPrecioNull As New ToolTip

    Public Sub New()
        InitializeComponent()
        ' Comes after InitializeComponent so the designer controls exist when the DPI manager
        ' configures them against a 144-DPI, 1400x924 design size.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, New Size(1400, 924), True)
    End Sub

    ''' <summary>
    ''' Returns the cached printer for the product, otherwise "Orden"; a product with no cache entry
    ''' yields "Orden".
    ''' </summary>
    Private Function ObtenerImpresoraProducto(ByVal producto As String) As String
        If _cacheImpresoraProducto.ContainsKey(producto) Then
            Return _cacheImpresoraProducto(producto)
        End If
        Return "Orden"
    End Function

    Private Sub FrmVentas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = Variables_Generales.Color_Fondo

        PictureBox1.Image = My.Forms.Ventana_Principal.Logo.Image

        Ordenes.DefaultCellStyle.SelectionBackColor = Variables_Generales.Color_Form
        Ordenes.RowTemplate.Height = 25

        Cerrar.ForeColor = Variables_Generales.Color_Label
        Cerrar.BackColor = Variables_Generales.Color_Form

        Registrar.ForeColor = Variables_Generales.Color_Label
        Registrar.BackColor = Variables_Generales.Color_Form

        Solo_Orden.ForeColor = Variables_Generales.Color_Label
        Solo_Orden.BackColor = Variables_Generales.Color_Form

        Adicion_Orden.ForeColor = Variables_Generales.Color_Label
        Adicion_Orden.BackColor = Variables_Generales.Color_Form

        Orden_Unica.ForeColor = Variables_Generales.Color_Label
        Orden_Unica.BackColor = Variables_Generales.Color_Form

        Imprimir_Factura.ForeColor = Variables_Generales.Color_Label
        Imprimir_Factura.BackColor = Variables_Generales.Color_Form

        Imprimir_Orden.ForeColor = Variables_Generales.Color_Label
        Imprimir_Orden.BackColor = Variables_Generales.Color_Form

        Confirmar.ForeColor = Variables_Generales.Color_Label
        Confirmar.BackColor = Variables_Generales.Color_Form

        Cliente_Nuevo.ForeColor = Variables_Generales.Color_Label
        Cliente_Nuevo.BackColor = Variables_Generales.Color_Form

        Pre_Venta.ForeColor = Variables_Generales.Color_Label
        Pre_Venta.BackColor = Variables_Generales.Color_Form

        Separar.ForeColor = Variables_Generales.Color_Label
        Separar.BackColor = Variables_Generales.Color_Form

        Orden_Online.ForeColor = Variables_Generales.Color_Label
        Orden_Online.BackColor = Variables_Generales.Color_Form

        Eliminar_Datos.ForeColor = Variables_Generales.Color_Label
        Eliminar_Datos.BackColor = Variables_Generales.Color_Form_Oscuro

        Eliminar.ForeColor = Variables_Generales.Color_Label
        Eliminar.BackColor = Variables_Generales.Color_Form_Oscuro

        Eliminar_Todo.ForeColor = Variables_Generales.Color_Label
        Eliminar_Todo.BackColor = Variables_Generales.Color_Form_Oscuro

        Cmb_TCliente.ForeColor = Variables_Generales.Color_Label
        Cmb_TCliente.BackColor = Variables_Generales.Color_Form

        Tlt_Cantidad.SetToolTip(Txt_Cantidad, "Agrega la cantidad y presiona enter para agregar el producto a la venta")
        Tlt_Preventa.SetToolTip(Pre_Venta, "Imprime una factura antes de realizar la venta, por si el cliente requiere mas información")

        Label1.BackColor = Variables_Generales.Color_Form
        Label2.BackColor = Variables_Generales.Color_Form
        Label3.BackColor = Variables_Generales.Color_Form
        Label4.BackColor = Variables_Generales.Color_Form
        Label5.BackColor = Variables_Generales.Color_Form
        Label6.BackColor = Variables_Generales.Color_Form
        Label7.BackColor = Variables_Generales.Color_Form
        Label8.BackColor = Variables_Generales.Color_Form
        Label9.BackColor = Variables_Generales.Color_Form
        Label10.BackColor = Variables_Generales.Color_Form
        Label11.BackColor = Variables_Generales.Color_Form
        Label12.BackColor = Variables_Generales.Color_Form
        Label13.BackColor = Variables_Generales.Color_Form
        Label14.BackColor = Variables_Generales.Color_Form
        Label15.BackColor = Variables_Generales.Color_Form
        Label16.BackColor = Variables_Generales.Color_Form

        Label1.ForeColor = Variables_Generales.Color_Label
        Label2.ForeColor = Variables_Generales.Color_Label
        Label3.ForeColor = Variables_Generales.Color_Label
        Label4.ForeColor = Variables_Generales.Color_Label
        Label5.ForeColor = Variables_Generales.Color_Label
        Label6.ForeColor = Variables_Generales.Color_Label
        Label7.ForeColor = Variables_Generales.Color_Label
        Label8.ForeColor = Variables_Generales.Color_Label
        Label9.ForeColor = Variables_Generales.Color_Label
        Label10.ForeColor = Variables_Generales.Color_Label
        Label11.ForeColor = Variables_Generales.Color_Label
        Label12.ForeColor = Variables_Generales.Color_Label
        Label13.ForeColor = Variables_Generales.Color_Label
        Label14.ForeColor = Variables_Generales.Color_Label
        Label15.ForeColor = Variables_Generales.Color_Label
        Label16.ForeColor = Variables_Generales.Color_Label

        Cmb_TCliente.Items.Add("Telefono")
        Cmb_TCliente.Items.Add("ID")

        ' Restriccion_Version reads the shared Restriccion key, so the key is set first;
        ' LlenarGrid later changes it to "Ventas-Info".
        Variables_Generales.Restriccion = "Ventas"
        Restricciones.Restriccion_Version()

        ' Llenar_Clientes runs before Parametrizacion, so it reads whatever Cmb_TCliente.Text
        ' holds at this point, not the "Telefono" default set later.
        Llenar_Clientes()
        LlenarGrid()
        Funciones.Cargar_Mesas()


        ' Binding to the shared Tabla_Sistema fills the list, and ResetText clears the shown text
        ' so the form opens with no product chosen.
        Cmb_Producto.DataSource = Variables_Generales.Tabla_Sistema
        Cmb_Producto.DisplayMember = "Producto"
        Cmb_Producto.ResetText()
        Cmb_Producto.Focus()


        Variables_Generales.Instruccion = "SELECT Factura, Orden FROM Principal"
        Dim Datos_Principal As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")
        ' Only the first row of Principal is used, and an empty table makes Rows(0) throw; CBool
        ' accepts "True"/"False" or numeric text such as "1".
        Imprimir_Factura.Checked = CBool((Datos_Principal.Rows(0).Item(0).ToString))
        Imprimir_Orden.Checked = CBool((Datos_Principal.Rows(0).Item(1).ToString))


        Variables_Generales.Instruccion = "SELECT Cantidad_Ordenes FROM Configuracion"
        Datos_Principal = Funciones.Fun_Cargar_Datos_Multiples("Datos")
        ' A value outside Nup_Ordenes' Minimum/Maximum makes the assignment throw.
        Nup_Ordenes.Value = CDec(Datos_Principal.Rows(0).Item(0).ToString)


        ' These only enable the fields; when a flag is off, the field keeps its designer state.
        If Imprimir_Factura.Checked = True Then
            Direccion.Enabled = True
        End If
        If Imprimir_Orden.Checked = True Then
            Anotaciones.Enabled = True
        End If

        If Variables_Generales.Pc_Auxiliar = "Principal" Then
            Orden_Online.Visible = True
        End If

        ' On an auxiliary station the invoice flag is forced on after the Direccion check above
        ' has run, so Direccion.Enabled still follows the stored flag. The client and printing
        ' groups are then hidden.
        If Variables_Generales.Pc_Auxiliar = "Si" Then
            Orden_Online.Visible = True
            Solo_Orden.Visible = False
            Gpb_Cliente.Enabled = False
            Gpb_Moto.Enabled = False
            Imprimir_Factura.Checked = True
            Imprimir_Orden.Visible = True
            Label7.Visible = False
            Pre_Venta.Visible = False
            Gpb_Imprimir.Visible = False
            Gpb_Cliente.Visible = False
        End If

        ' Masks the stock figure with asterisks while Inventario_Realizado is "No".
        If Variables_Generales.Inventario_Realizado = "No" Then
            Txt_Inventario.PasswordChar = "*"
        End If

        ' Parametrizacion only fills in "Telefono" in mode 0 when the lookup box is still empty.
        Parametrizacion()

        ' Aplicar configuración de UI
        ConfiguradorUI.ConfigurarFrmVentas(Me)

        ' The values computed here are vertical positions that stack controls under Txt_Telefono.
        ' For example, Bottom 100 puts Label5 at 109, Anotaciones 3 px below Label5 and the radio
        ' buttons 6 px below Anotaciones. An exception leaves the layout half moved.
        If Variables_Generales.Modo_Instalador = "CM" Then
            Try
                Anotaciones.Size = Direccion.Size

                Dim X_Posicion_Label As Integer = Txt_Telefono.Bottom + 9
                Label5.Location = New Point(Label5.Location.X, X_Posicion_Label)

                Dim X_Posicion_Anotaciones As Integer = Label5.Bottom + 3 'Anotaciones
                Anotaciones.Location = New Point(Anotaciones.Location.X, X_Posicion_Anotaciones)

                Dim X_Rdb_opciones As Integer = Anotaciones.Bottom + 6 'Rdb
                Rdb_LLevar.Location = New Point(Rdb_LLevar.Location.X, X_Rdb_opciones)
                Rdb_Mesa.Location = New Point(Rdb_Mesa.Location.X, X_Rdb_opciones)
                Rdb_Domicilio.Location = New Point(Rdb_Domicilio.Location.X, X_Rdb_opciones)
                Rdb_Recoger.Location = New Point(Rdb_Recoger.Location.X, X_Rdb_opciones)
            Catch ex As Exception
            End Try
        End If

        ' With Option Compare Text this match is case-insensitive.
        If Variables_Generales.Nombre_Pc = "PC-DESARROLLO" Then
            Separar.Visible = True
        End If

    End Sub

    Private Sub Parametrizacion()
        If Variables_Generales.Modo_App = 0 Then
            If Cmb_TCliente.Text = "" Then
                Cmb_TCliente.Text = "Telefono"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the column list by mode: 4 adds ID_Venta and Hora, 0 adds Hora and Id_Comanda, 2 adds
    ''' Hora, and any other mode keeps the six base columns. In mode 2 for table Don's this gives
    ''' "... Estado , Hora FROM Mesa WHERE Mesa = 'Don''s'", since each apostrophe is doubled.
    ''' </summary>
    Private Sub LlenarGrid()

        Variables_Generales.Instruccion = "SELECT Producto, Cantidad, Precio, Total, ID, Estado "

        If Variables_Generales.Modo_App = 4 Then
            Variables_Generales.Instruccion = Variables_Generales.Instruccion + ", ID_Venta, Hora"
        End If

        If Variables_Generales.Modo_App = 0 Then
            Variables_Generales.Instruccion = Variables_Generales.Instruccion + ", Hora, Id_Comanda"
        End If

        If Variables_Generales.Modo_App = 2 Then
            Variables_Generales.Instruccion = Variables_Generales.Instruccion + ", Hora"
        End If

        Variables_Generales.Instruccion = Variables_Generales.Instruccion + " FROM Mesa WHERE Mesa = '" & Variables_Generales.Nombre_Mesa.Replace("'", "''") & "'"

        ' The columns named after this load must be in the SELECT. Hora is touched only in modes 0
        ' and 2, which both add it.
        Funciones.Fun_Cargar_Tabla(Ordenes, "Datos")
        Ordenes.Columns("ID").Visible = False
        Ordenes.Columns("Estado").Visible = False

        Ordenes.Columns("Total").DefaultCellStyle.Format = "c0"
        Ordenes.Columns("Precio").DefaultCellStyle.Format = "c0"

        Ordenes.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Indexes 1–3 are Cantidad, Precio and Total, following the SELECT order.
        Ordenes.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Ordenes.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Ordenes.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Ordenes.Columns("Producto").Width = 220
        Ordenes.Columns("Cantidad").Width = 60
        Ordenes.Columns("Precio").Width = 100
        Ordenes.Columns("Total").Width = 140


        Ordenes.Columns("Producto").ReadOnly = True
        Ordenes.Columns("Precio").ReadOnly = True
        Ordenes.Columns("Total").ReadOnly = True


        ' Cantidad stays editable in the grid in every mode except 0 and 2.
        If Variables_Generales.Modo_App = 0 Or Variables_Generales.Modo_App = 2 Then
            Ordenes.Columns("Cantidad").ReadOnly = True
        End If

        If Variables_Generales.Modo_App = 2 Then
            ' Mode 2 shows Hora only when Agrupacion_Ventas is "No". Mode 0 below formats Hora but
            ' leaves its visibility unchanged.
            If Variables_Generales.Agrupacion_Ventas = "No" Then
                Ordenes.ScrollBars = ScrollBars.Both
                Ordenes.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
                Ordenes.Columns("Hora").Visible = True
            End If
        End If

        If Variables_Generales.Modo_App = 0 Then
            Ordenes.ScrollBars = ScrollBars.Both
            Ordenes.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
            Ordenes.Columns("Id_Comanda").Visible = False
            ' In mode 0 an empty order preselects the default sale type on
            ' Variables_Generales.Mesa. "Llevar" and "Mesa" are the only values acted on.
            If Ordenes.RowCount = 0 Then
                If Variables_Generales.Venta_Predeterminada <> "Ninguna" Then
                    If Variables_Generales.Venta_Predeterminada = "Llevar" Then
                        Variables_Generales.Mesa.Rdb_LLevar.Checked = True
                    ElseIf Variables_Generales.Venta_Predeterminada = "Mesa" Then
                        Variables_Generales.Mesa.Rdb_Mesa.Checked = True
                    End If
                End If
            End If
        End If
        ' SQL SUM over no matching rows returns NULL rather than 0, and "0" is passed as the
        ' loader's third argument.
        Variables_Generales.Instruccion = "SELECT SUM(Total) FROM Mesa WHERE Mesa = '" & Variables_Generales.Nombre_Mesa.Replace("'", "''") & "'"
        Funciones.Fun_Cargar_Dato_Unico(Variables_Generales.Mesa.Txt_Total, "Datos", "0")

        Variables_Generales.Restriccion = "Ventas-Info"
        Restricciones.Restriccion_Version()

    End Sub

    ''' <summary>
    ''' Builds the client lookup query. Typed text is matched case-insensitively against the combo
    ''' items, and the item's own text goes into the SQL, so "telefono" becomes "Telefono" and only
    ''' listed item names reach the query. Text that matches no item exits without reloading, and
    ''' empty text skips the match altogether.
    ''' </summary>
    Public Sub Llenar_Clientes()
        Dim Contenido As String = Cmb_TCliente.Text
        If Contenido <> "" Then
            Dim Columna As String = Nothing
            For Each Opcion As Object In Cmb_TCliente.Items
                If String.Equals(Opcion.ToString(), Contenido, StringComparison.OrdinalIgnoreCase) Then
                    Columna = Opcion.ToString()
                    Exit For
                End If
            Next
            If Columna Is Nothing Then
                Exit Sub
            End If
            Contenido = Columna
        End If
        Variables_Generales.Instruccion = "SELECT " & Contenido & " FROM Clientes"
        Funciones.Fun_Cargar_Combo_Box(Cmb_Dato, "Datos", Contenido)
    End Sub

    ''' <summary>
    ''' Validates the product when focus leaves. Typed text that selected no list item is rejected,
    ''' the box is cleared and focus returns to it.
    ''' </summary>
    Private Sub Cmb_Producto_Leave(sender As Object, e As EventArgs) Handles Cmb_Producto.Leave

        If Cmb_Producto.SelectedIndex = -1 And Cmb_Producto.Text <> "" Then
            MsgBox("Selecione un Producto Valido", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
            Cmb_Producto.ResetText()
            Cmb_Producto.Focus()
            Txt_Cantidad.Text = ""
            Exit Sub
        Else

            If Cmb_Producto.Text <> "" Then

                Try

                    Variables_Generales.Instruccion = "SELECT PRECIO, ID FROM PRODUCTOS WHERE PRODUCTO = '" & Cmb_Producto.Text.Replace("'", "''") & "'"
                    Dim Datos_Producto As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")
                    ' Only the first matching row is used; a product with no PRODUCTOS row throws
                    ' here and lands in the outer Catch.
                    Txt_Precio.Text = Datos_Producto.Rows(0).Item(0).ToString
                    ' Formats with the pattern "$#,##0", e.g. 12500 becomes "$12,500" with the
                    ' current culture's group separator.
                    Txt_Precio.Text = Format(CDec(Txt_Precio.Text), "$#,##0")
                    Txt_ID.Text = Datos_Producto.Rows(0).Item(1).ToString

                    ' The integer 1 is converted to text implicitly; each newly chosen product
                    ' starts at quantity 1 and price option "1".
                    Txt_Cantidad.Text = 1
                    Cmb_Precio.Text = "1"

                    Variables_Generales.Restriccion = "Ventas-3"
                    Restricciones.Restriccion_Version()

                    Datos_Producto = Nothing

                    ' The stock lookup only matches an Insumos row of the same name flagged
                    ' Inventario_Directo. Any failure here is swallowed, so the price already
                    ' shown stays.
                    Try
                        Variables_Generales.Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = '" & Cmb_Producto.Text.Replace("'", "''") & "' AND Inventario_Directo = True"
                        Funciones.Fun_Cargar_Dato_Unico(Txt_Inventario, "Datos", "0")
                    Catch ex As Exception
                    End Try

                Catch ex As Exception
                    ' Any earlier failure lands here, and fields set before the failing step keep
                    ' their new values.
                    MsgBox("Faltan datos del Producto por configurar", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                End Try

            Else
                ' An empty product box clears the quantity and resets the price selector.
                Txt_Cantidad.Text = ""
                Cmb_Precio.Text = "1"
                Cmb_Precio.ResetText()

            End If
        End If
    End Sub

End Class
