' Adapts the main window and the product, sales and V15 sale forms to the installer mode in
' Variables_Generales.Modo_Instalador: "AM", "TD", or any other value, which gets the
' table-and-delivery layout. ConfigurarVentanaPrincipal sends each mode to its own layout routine,
' then applies the delivery-panel colors and the executable's icon. The module-level flag records
' that the AM layout moved Mesa00–Mesa02, so a later switch to another mode restores their
' designer geometry first. Option Compare Text makes every mode, permission and price-count string
' comparison here case-insensitive, and nearly every routine swallows all exceptions, so a missing
' control or column silently skips the rest of that Try block.
Option Compare Text

Public Module ConfiguradorUI

    ''' <summary>
    ''' Set to True only at the end of a successful AplicarLayoutAlmacen, and cleared after TD or
    ''' the default mode resets the tables; without it, leaving AM would keep Mesa00–Mesa02 at their
    ''' AM positions and images.
    ''' </summary>
    Private _layoutAMaplicado As Boolean = False

    Public Sub ConfigurarVentanaPrincipal()
        Try
            ' Because of Option Compare Text, "am" or "td" match as well; any other value,
            ' including an empty one, falls to the default branch.
            Select Case Variables_Generales.Modo_Instalador
                Case "AM"
                    AplicarLayoutAlmacen()
                Case "TD"
                    ' The reset runs before the TD layout, so the count-based visibility applied
                    ' afterwards overrides the reset's unconditional showing of Mesa03–Mesa40.
                    If _layoutAMaplicado Then
                        ResetMesasADesigner()
                        _layoutAMaplicado = False
                    End If
                    AplicarLayoutTienda()
                Case Else
                    If _layoutAMaplicado Then
                        ResetMesasADesigner()
                        _layoutAMaplicado = False
                    End If
                    AplicarLayoutComidas()
            End Select
            ' Runs for every mode, after the layout, so the colors and icon are applied whichever
            ' branch was taken.
            AplicarColoresDomicilios()
            AplicarIconoApp()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AplicarIconoApp()
        Try
            ' ExtractAssociatedIcon reads the icon embedded in the running executable, so the
            ' window shows the same icon as the program file.
            Dim ico As System.Drawing.Icon = System.Drawing.Icon.ExtractAssociatedIcon(Application.ExecutablePath)
            If ico IsNot Nothing Then
                Ventana_Principal.Icon = ico
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AplicarColoresDomicilios()
        Try
            Ventana_Principal.Confirmado.ForeColor = Variables_Generales.Color_Label
            Ventana_Principal.Confirmado.BackColor = Variables_Generales.Color_Form
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores Mesa00–Mesa02 to their designer location, size and background image from the form's
    ''' resources, and shows again the delivery list, Confirmado, both Tsp_Insumos items and
    ''' Mesa03–Mesa40, undoing what AplicarLayoutAlmacen changed.
    ''' </summary>
    Private Sub ResetMesasADesigner()
        Try
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Ventana_Principal))
            ' Anchor is cleared before moving and set again afterwards, so the distance to the
            ' right edge that Top|Right anchoring keeps is taken from the restored position rather
            ' than the old one.
            Ventana_Principal.Mesa00.Anchor = AnchorStyles.None
            Ventana_Principal.Mesa00.Location = New System.Drawing.Point(8, 128)
            Ventana_Principal.Mesa00.Size = New System.Drawing.Size(228, 223)
            Ventana_Principal.Mesa00.BackgroundImage = CType(resources.GetObject("Mesa00.BackgroundImage"), System.Drawing.Image)
            Ventana_Principal.Mesa00.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Ventana_Principal.Mesa01.Anchor = AnchorStyles.None
            Ventana_Principal.Mesa01.Location = New System.Drawing.Point(244, 128)
            Ventana_Principal.Mesa01.Size = New System.Drawing.Size(110, 100)
            Ventana_Principal.Mesa01.BackgroundImage = CType(resources.GetObject("Mesa01.BackgroundImage"), System.Drawing.Image)
            Ventana_Principal.Mesa01.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Ventana_Principal.Mesa02.Anchor = AnchorStyles.None
            Ventana_Principal.Mesa02.Location = New System.Drawing.Point(363, 128)
            Ventana_Principal.Mesa02.Size = New System.Drawing.Size(110, 100)
            Ventana_Principal.Mesa02.BackgroundImage = CType(resources.GetObject("Mesa02.BackgroundImage"), System.Drawing.Image)
            Ventana_Principal.Mesa02.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Ventana_Principal.Lista_Domicilios.Visible = True
            Ventana_Principal.Confirmado.Visible = True
            Ventana_Principal.Tsp_Insumos.Visible = True
            Ventana_Principal.Tsp_Insumos_Asigandos.Visible = True
            ' i.ToString("00") yields Mesa03 through Mesa40; Controls.Find with True searches
            ' nested containers too, missing names are skipped, and the inner Try keeps one
            ' failing control from stopping the loop.
            For i As Integer = 3 To 40
                Try
                    Dim ctrl As Control = Ventana_Principal.Controls.Find("Mesa" & i.ToString("00"), True).FirstOrDefault()
                    If ctrl IsNot Nothing Then
                        ctrl.Visible = True
                    End If
                Catch
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AplicarLayoutAlmacen()
        Try
            Ventana_Principal.Lista_Domicilios.Visible = False
            Ventana_Principal.Confirmado.Visible = False
            Ventana_Principal.Tsp_Insumos.Visible = False
            Ventana_Principal.Tsp_Insumos_Asigandos.Visible = False
            ' Only Mesa00–Mesa02 stay in the AM layout; every found table from Mesa03 to Mesa40 is
            ' hidden.
            For i As Integer = 3 To 40
                Try
                    Dim ctrl As Control = Ventana_Principal.Controls.Find("Mesa" & i.ToString("00"), True).FirstOrDefault()
                    If ctrl IsNot Nothing Then
                        ctrl.Visible = False
                    End If
                Catch
                End Try
            Next
            Dim anchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Right
            ' Worked example: with a client width of 1000, base_x = 1000 − 15 − 110 = 875 and
            ' Mesa00 goes to x = 875 − 10 − 228 = 637, so the 110-wide Mesa01/Mesa02 sit 15 px
            ' from the right edge and Mesa00 sits 10 px to their left.
            Dim base_x As Integer = Ventana_Principal.ClientSize.Width - 15 - 110
            Dim mesa00_lbl As Integer = base_x - 10 - 228
            Ventana_Principal.Mesa00.Location = New Point(mesa00_lbl, 97)
            Ventana_Principal.Mesa00.Size = New Size(228, 223)
            ' Top|Right anchoring keeps all three attached to the right edge when the window is
            ' resized after this layout.
            Ventana_Principal.Mesa00.Anchor = anchor
            Ventana_Principal.Mesa00.Visible = True
            Ventana_Principal.Mesa01.Location = New Point(base_x, 97)
            Ventana_Principal.Mesa01.Size = New Size(110, 100)
            Ventana_Principal.Mesa01.Anchor = anchor
            Ventana_Principal.Mesa01.Visible = True
            ' Mesa02 starts at y 210, 13 px below Mesa01's bottom edge at 97 + 100 = 197.
            Ventana_Principal.Mesa02.Location = New Point(base_x, 210)
            Ventana_Principal.Mesa02.Size = New Size(110, 100)
            Ventana_Principal.Mesa02.Anchor = anchor
            Ventana_Principal.Mesa02.Visible = True
            ' The image is optional: if the file is absent, Mesa01 and Mesa02 keep whatever
            ' background they had; when present, one Image instance is shared by both.
            Try
                Dim iconPath As String = System.IO.Path.Combine(Application.StartupPath, "Resources", "Bolsa.png")
                If System.IO.File.Exists(iconPath) Then
                    Dim icono As System.Drawing.Image = System.Drawing.Image.FromFile(iconPath)
                    Ventana_Principal.Mesa01.BackgroundImage = icono
                    Ventana_Principal.Mesa01.BackgroundImageLayout = ImageLayout.Zoom
                    Ventana_Principal.Mesa02.BackgroundImage = icono
                    Ventana_Principal.Mesa02.BackgroundImageLayout = ImageLayout.Zoom
                End If
            Catch ex As Exception
            End Try
            ' Reached only when every earlier step succeeded; an exception above leaves the flag
            ' False, so no reset is attempted later.
            _layoutAMaplicado = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides the delivery list and Confirmado but leaves Tsp_Insumos as it is, unlike the AM
    ''' layout.
    ''' </summary>
    Private Sub AplicarLayoutTienda()
        Try
            Ventana_Principal.Lista_Domicilios.Visible = False
            Ventana_Principal.Confirmado.Visible = False
            AplicarVisibilidadMesasPorCantidad()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AplicarLayoutComidas()
        Try
            ' Visibility must be set from the same table count that the delivery repositioning
            ' uses, so the list lands below the last visible row.
            AplicarVisibilidadMesasPorCantidad()
            AjustarPosicionDomiciliosSegunMesas()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Worked example: a Cantidad_Mesas of 0, negative or above 41 gives 21, so ultimaVisible is 20
    ''' and Mesa01–Mesa20 show while Mesa21–Mesa40 hide; 41 shows all forty, and 1 hides them all.
    ''' Mesa00 is never touched here, so the count includes it.
    ''' </summary>
    Private Sub AplicarVisibilidadMesasPorCantidad()
        Try
            Dim cantidad As Integer = 21
            If Variables_Generales.Cantidad_Mesas > 0 AndAlso Variables_Generales.Cantidad_Mesas <= 41 Then
                cantidad = Variables_Generales.Cantidad_Mesas
            End If
            Dim ultimaVisible As Integer = cantidad - 1
            For i As Integer = 1 To 40
                Dim nombreMesa As String = "Mesa" & i.ToString("00")
                Try
                    Dim ctrl As Control = Ventana_Principal.Controls.Find(nombreMesa, True).FirstOrDefault()
                    If ctrl IsNot Nothing Then ctrl.Visible = (i <= ultimaVisible)
                Catch
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks the vertical band from the visible table count: up to Mesa20 gives 378/612,
    ''' Mesa21–Mesa30 gives 506/740, and beyond gives 634/868; each band moves 128 px and Confirmado
    ''' always sits 234 px below the list. For example, 25 tables make ultimaVisible 24 and use
    ''' 506/740.
    ''' </summary>
    Private Sub AjustarPosicionDomiciliosSegunMesas()
        Try
            Dim cantidad As Integer
            If Variables_Generales.Cantidad_Mesas > 0 AndAlso Variables_Generales.Cantidad_Mesas <= 41 Then
                cantidad = Variables_Generales.Cantidad_Mesas
            Else
                cantidad = 21
            End If
            Dim ultimaVisible As Integer = cantidad - 1
            Dim domicilio_y As Integer = 378
            Dim confirmado_y As Integer = 612
            If ultimaVisible > 30 Then
                domicilio_y = 634
                confirmado_y = 868
            ElseIf ultimaVisible > 20 Then
                domicilio_y = 506
                confirmado_y = 740
            End If
            ' The X positions are kept as they are; only the vertical position depends on the
            ' table count.
            Dim domicilio_x As Integer = Ventana_Principal.Lista_Domicilios.Location.X
            Dim confirmado_x As Integer = Ventana_Principal.Confirmado.Location.X
            Ventana_Principal.Lista_Domicilios.Location = New Point(domicilio_x, domicilio_y)
            Ventana_Principal.Confirmado.Location = New Point(confirmado_x, confirmado_y)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns before the Try when frm is Nothing; otherwise configures product fields and grid
    ''' columns by mode, price count and the user's edit permission.
    ''' </summary>
    Public Sub ConfigurarFrmProductos(frm As FrmProductos)
        If frm Is Nothing Then Return
        Try
            Dim modoTiendaAlmacen As Boolean = (Variables_Generales.Modo_Instalador = "AM" OrElse Variables_Generales.Modo_Instalador = "TD")
            Dim modoSoloAlmacen As Boolean = (Variables_Generales.Modo_Instalador = "AM")
            ' Set in every mode, before any mode-specific change.
            frm.Cmb_Inventario.Text = "No"
            frm.Label5.Visible = modoTiendaAlmacen : frm.Txt_Codigo.Visible = modoTiendaAlmacen : frm.Masivo.Visible = modoSoloAlmacen
            If modoTiendaAlmacen Then
                frm.Label8.BackColor = Variables_Generales.Color_Form : frm.Label9.BackColor = Variables_Generales.Color_Form
                frm.Label8.ForeColor = Variables_Generales.Color_Label : frm.Label9.ForeColor = Variables_Generales.Color_Label
                frm.Lista_Productos.Columns("Inventario").Visible = False
            End If
            ' AM/TD show the code column and split width across three price columns; any other
            ' mode hides the extra prices, code and supplier columns and widens the product column
            ' to 500.
            If modoTiendaAlmacen Then
                frm.Lista_Productos.Columns("Id_Proveedor").Visible = False
                ' "c0" formats the value as currency with no decimals under the current culture.
                frm.Lista_Productos.Columns("Precio_2").DefaultCellStyle.Format = "c0"
                frm.Lista_Productos.Columns("Precio_3").DefaultCellStyle.Format = "c0"
                frm.Lista_Productos.Columns("Producto").Width = 290
                frm.Lista_Productos.Columns("Precio").Width = 60
                frm.Lista_Productos.Columns("Precio_2").Width = 60
                frm.Lista_Productos.Columns("Precio_3").Width = 60
                frm.Lista_Productos.Columns("Inventario_Directo").Width = 55
                frm.Lista_Productos.Columns("Costo").Width = 60
                frm.Lista_Productos.Columns("Codigo").Width = 60
                frm.Lista_Productos.Columns("Codigo").Visible = True
            Else
                frm.Lista_Productos.Columns("Precio_2").Visible = False
                frm.Lista_Productos.Columns("Precio_3").Visible = False
                frm.Lista_Productos.Columns("Codigo").Visible = False
                frm.Lista_Productos.Columns("Id_Proveedor").Visible = False
                frm.Lista_Productos.Columns("Producto").Width = 500
                frm.Lista_Productos.Columns("Precio").Width = 60
                frm.Lista_Productos.Columns("Inventario_Directo").Width = 60
                frm.Lista_Productos.Columns("Costo").Width = 60
            End If
            ' Price-count visibility is applied only in AM/TD and only when a configuration row
            ' exists. Integer.TryParse sets the result to 0 when parsing fails, so a non-numeric
            ' Cantidad_Precios hides both extra prices; "2" shows only the second and "3" shows
            ' both.
            If modoTiendaAlmacen AndAlso Variables_Generales.Tabla_Configuracion IsNot Nothing AndAlso Variables_Generales.Tabla_Configuracion.Rows.Count > 0 Then
                Dim cantidadPrecios As Integer = 1
                Integer.TryParse(Variables_Generales.Tabla_Configuracion.Rows(0)("Cantidad_Precios").ToString(), cantidadPrecios)
                frm.Txt_Precio2.Visible = (cantidadPrecios >= 2) : frm.Label8.Visible = (cantidadPrecios >= 2)
                frm.Lista_Productos.Columns("Precio_2").Visible = (cantidadPrecios >= 2)
                frm.Txt_Precio3.Visible = (cantidadPrecios >= 3) : frm.Label9.Visible = (cantidadPrecios >= 3)
                frm.Lista_Productos.Columns("Precio_3").Visible = (cantidadPrecios >= 3)
            End If
            ' With no permission row, the columns keep their current ReadOnly state; with one,
            ' anything other than "Si" (case-insensitive) makes the price columns read-only and
            ' disables Eliminar.
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso Variables_Generales.Usuario_Permisos.Rows.Count > 0 Then
                Dim permitirModificar As Boolean = (Variables_Generales.Usuario_Permisos.Rows(0)("Modificar_Productos").ToString() = "Si")
                frm.Lista_Productos.Columns("Precio").ReadOnly = Not permitirModificar
                If frm.Lista_Productos.Columns.Contains("Precio_2") Then frm.Lista_Productos.Columns("Precio_2").ReadOnly = Not permitirModificar
                If frm.Lista_Productos.Columns.Contains("Precio_3") Then frm.Lista_Productos.Columns("Precio_3").ReadOnly = Not permitirModificar
                frm.Eliminar.Enabled = permitirModificar
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns before the Try when frm is Nothing; AM hides the whole sale group and order options,
    ''' TD keeps the group but hides address, phone and order-type choices, and any other mode shows
    ''' them all.
    ''' </summary>
    Public Sub ConfigurarFrmVentas(frm As FrmVentas)
        If frm Is Nothing Then Return
        Try
            Dim esAlmacen As Boolean = (Variables_Generales.Modo_Instalador = "AM")
            Dim esTienda As Boolean = (Variables_Generales.Modo_Instalador = "TD")
            Dim modoTiendaAlmacen As Boolean = (esAlmacen OrElse esTienda)
            frm.Label13.Visible = modoTiendaAlmacen
            frm.Txt_Codigo.Visible = modoTiendaAlmacen
            If esAlmacen Then
                frm.Gpb_Venta.Visible = False : frm.Solo_Orden.Visible = False : frm.Adicion_Orden.Visible = False : frm.Orden_Online.Visible = False
                ' Imprimir_Orden is unchecked as well as hidden, so a hidden checkbox cannot leave
                ' order printing switched on.
                frm.Orden_Unica.Visible = False : frm.Imprimir_Orden.Visible = False : frm.Imprimir_Orden.Checked = False : frm.Label8.Visible = False : frm.Nup_Ordenes.Visible = False
            ElseIf esTienda Then
                frm.Gpb_Venta.Visible = True : frm.Direccion.Visible = False : frm.Label6.Visible = False : frm.Txt_Telefono.Visible = False
                frm.Label16.Visible = False : frm.Rdb_Domicilio.Visible = False : frm.Rdb_LLevar.Visible = False : frm.Rdb_Mesa.Visible = False : frm.Rdb_Recoger.Visible = False
                ' TD moves Label5 and Anotaciones up to y 18 and 54 to fill the space of the
                ' hidden fields; the default branch puts them back at 212 and 246.
                frm.Label5.Location = New System.Drawing.Point(frm.Label5.Location.X, 18) : frm.Anotaciones.Location = New System.Drawing.Point(frm.Anotaciones.Location.X, 54)
            Else
                frm.Gpb_Venta.Visible = True : frm.Direccion.Visible = True : frm.Label6.Visible = True : frm.Txt_Telefono.Visible = True : frm.Label16.Visible = True
                frm.Rdb_Domicilio.Visible = True : frm.Rdb_LLevar.Visible = True : frm.Rdb_Mesa.Visible = True : frm.Rdb_Recoger.Visible = True
                frm.Solo_Orden.Visible = True : frm.Adicion_Orden.Visible = True : frm.Label5.Location = New System.Drawing.Point(frm.Label5.Location.X, 212)
                frm.Anotaciones.Location = New System.Drawing.Point(frm.Anotaciones.Location.X, 246)
            End If
            ' Cmb_Precio is rebuilt on every call: cleared, then filled with "1" to "N" for a
            ' price count of 2 or 3. In these single-line Ifs every colon-separated statement
            ' depends on the condition, and "1" or any other text hides the combo and leaves it
            ' empty.
            If Variables_Generales.Tabla_Configuracion IsNot Nothing AndAlso Variables_Generales.Tabla_Configuracion.Rows.Count > 0 Then
                Dim cantidadPrecios As String = Variables_Generales.Tabla_Configuracion.Rows(0)("Cantidad_Precios").ToString()
                frm.Cmb_Precio.Items.Clear()
                If cantidadPrecios = "1" Then frm.Cmb_Precio.Visible = False
                If cantidadPrecios = "2" Then frm.Cmb_Precio.Items.Add("1") : frm.Cmb_Precio.Items.Add("2") : frm.Cmb_Precio.Visible = True
                If cantidadPrecios = "3" Then frm.Cmb_Precio.Items.Add("1") : frm.Cmb_Precio.Items.Add("2") : frm.Cmb_Precio.Items.Add("3") : frm.Cmb_Precio.Visible = True
                If cantidadPrecios <> "1" AndAlso cantidadPrecios <> "2" AndAlso cantidadPrecios <> "3" Then frm.Cmb_Precio.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' There is no Nothing check here; a Nothing frm raises inside the Try and is swallowed, so
    ''' nothing is applied.
    ''' </summary>
    Public Sub ConfigurarFrmVentaV15(frm As FrmVentaV15)
        Try
            ' Worked example: MesaNumero Nothing gives "Venta · Mostrador", and 7 gives "Pedido ·
            ' Mesa 7"; only the default branch uses this title, while AM and TD pass a fixed one.
            Dim tituloBarra As String = If(
                frm.MesaNumero Is Nothing,
                "Venta · Mostrador",
                String.Format("Pedido · Mesa {0}", frm.MesaNumero.Value))
            Select Case Variables_Generales.Modo_Instalador
                Case "AM"
                    ' AM and TD pass the same first five flags and differ only in the sixth flag
                    ' and in TD adding "Domicilio" to the type list.
                    frm.AplicarSlots(True, True, False,
                                     False, True, False,
                                     "Venta · Mostrador",
                                     {"Mostrador"})
                Case "TD"
                    frm.AplicarSlots(True, True, False,
                                     False, True, True,
                                     "Venta · Mostrador",
                                     {"Mostrador", "Domicilio"})
                Case Else
                    ' The type order is fixed: Llevar, then Mesa N or Mostrador, then Domicilio
                    ' and Recoger; for MesaNumero 4 this gives {"Llevar", "Mesa 4", "Domicilio",
                    ' "Recoger"}.
                    Dim tipos As New List(Of String) From {"Llevar"}
                    tipos.Add(If(frm.MesaNumero Is Nothing, "Mostrador", String.Format("Mesa {0}", frm.MesaNumero.Value)))
                    tipos.Add("Domicilio")
                    tipos.Add("Recoger")
                    frm.AplicarSlots(False, False, True,
                                     True, True, True,
                                     tituloBarra, tipos.ToArray())
            End Select
        Catch ex As Exception
        End Try
    End Sub

End Module
