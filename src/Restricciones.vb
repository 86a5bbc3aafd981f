' Applies one of several screen or startup adjustments, chosen by the shared global Restriccion,
' then clears that global so the same request is not applied twice. Callers set Restriccion, and
' for "Ventas-2" also Temporal, before calling Restriccion_Version. The "Ventas" cases change
' controls on the Mesa form and "Configuracion" changes FrmConfiguracion; "Orden-Unica" prints one
' order sheet. "Carga" fills global settings such as Ruta, Fecha_Inventario, the mode pair and the
' print limits from the machine name Nombre_Pc. A machine that is not listed and has no Ruta yet
' gets a support message, and the application stops. Option Compare Text makes every string
' comparison in this file ignore case, so "ventas" selects the same case as "Ventas" and
' "cocina-a" matches "COCINA-A".
Option Compare Text

Module Restricciones

    ''' <summary>
    ''' Single entry point for all restriction requests. A Restriccion value that matches no Case
    ''' does nothing except reach the final reset, so a call made with no pending request is
    ''' harmless.
    ''' </summary>
    Public Sub Restriccion_Version()
        ' Dispatches on the global rather than a parameter, so the value must be assigned before
        ' the call. Each case reads and writes form controls or module-level variables directly.
        Select Case Restriccion
            Case "Ventas"
                ' Sets the customer-type combo text and shows the pre-sale control every time this
                ' case runs, whatever the machine role.
                Mesa.Cmb_TCliente.Text = "Telefono"
                Mesa.Pre_Venta.Visible = True

                ' Not binds looser than =, so this reads as Not (Pc_Auxiliar = "Auxiliar"). On a
                ' machine marked "Auxiliar" the four order-type radio buttons keep their current
                ' visibility, because this code never hides them.
                If Not Pc_Auxiliar = "Auxiliar" Then

                    ' The four radio buttons are only ever made visible here, never hidden, so
                    ' running this case repeatedly is idempotent.
                    Mesa.Rdb_Domicilio.Visible = True
                    Mesa.Rdb_LLevar.Visible = True
                    Mesa.Rdb_Mesa.Visible = True
                    Mesa.Rdb_Recoger.Visible = True
                End If

            Case "Ventas-2"
                ' Turns on invoice printing for the sale.
                Mesa.Imprimir_Factura.Checked = True
                ' Copies the shared Temporal string into the address box, so Temporal must hold
                ' the address before Restriccion is set to "Ventas-2".
                Mesa.Direccion.Text = Temporal
                ' Focus goes to the product combo last, after the address is filled, so the cursor
                ' lands where the next entry is typed.
                Mesa.Cmb_Producto.Focus()

            Case "Ventas-3"
                ' Only the two named products unlock the price box, and with text comparison
                ' "propina" also matches. Neither If sets ReadOnly back to True, so for any other
                ' product the box keeps whatever ReadOnly state it already had.
                If Mesa.Cmb_Producto.Text = "Propina" Then
                    ' ReadOnly is cleared before Focus so the user can type the amount straight
                    ' away.
                    Mesa.Txt_Precio.ReadOnly = False
                    Mesa.Txt_Precio.Focus()
                End If

                ' Separate from the check above. A product name can equal only one of the two
                ' strings, so at most one of these blocks runs.
                If Mesa.Cmb_Producto.Text = "Descuento Promo" Then
                    Mesa.Txt_Precio.ReadOnly = False
                    Mesa.Txt_Precio.Focus()
                End If

            Case "Orden-Unica"
                ' Solo la linea seleccionada de la orden (HojaImpresion3) a la impresora de ordenes.
                ImprimirDocumentoSeguro(Mesa.HojaImpresion3, Impresora_Orden, "la orden")

            Case "Configuracion"
                ' Reveals the label and the sale-type combo on the configuration form. This code
                ' only ever shows them, and never hides them again.
                FrmConfiguracion.Label9.Visible = True
                FrmConfiguracion.Cmb_Venta.Visible = True

            Case "Carga"
                ' Defaults are assigned before the machine chain, so a branch only writes what
                ' differs. For example, COCINA-E sets no Limite_Impresion and ends with 21 from
                ' here, while COCINA-G overwrites it with 31.
                Modo_App = 0
                ' Throughout this chain Modo_App and Modo_Instalador change together as the pairs
                ' 0/"CM", 2/"TD" and 3/"AM". When adding a machine, set both so they stay paired.
                Modo_Instalador = "CM"
                ' Limite_Impresion_2 and Cantidad_Mesas get no default here, so a branch that does
                ' not assign them leaves whatever value those globals already held.
                Limite_Impresion = 21

                ' Decimales is set the same way for every machine, because nothing in the chain
                ' below overrides it.
                Decimales = "No"

                ' The first matching name wins in this If/ElseIf chain, and comparison ignores
                ' case. A name listed twice would only ever reach its first branch.
                If Nombre_Pc = "DEV-PC-01" Then
                    ' Each Ruta assigned in this chain is a folder path ending with a backslash.
                    ' Keep that form when adding entries.
                    Ruta = "C:\Users\usuario\Dropbox\Estudio Alfa\Desarrollo\Soluciones\Pruebas\Empresa\"
                    Fecha_Inventario = "12/06/2018"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "DEV-PC-02" Then
                    Ruta = "D:\Dropbox\Estudio Alfa\Desarrollo\Soluciones\Pruebas\Empresa\"
                    Fecha_Inventario = "12/06/2018"
                    Limite_Impresion = 21
                    ' One of the few branches that sets Limite_Impresion_2. Machines that skip it
                    ' keep the prior value of that global.
                    Limite_Impresion_2 = 31

                ElseIf Nombre_Pc = "DEV-PC-03" Then
                    Ruta = "D:\Dropbox\Comidas\"
                    Fecha_Inventario = "12/06/2018"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "DEV-PC-04" Then
                    Ruta = "C:\Users\Estudio Alfa\Dropbox\Alfa Desktop\"
                    Fecha_Inventario = "12/06/2018"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "DEV-PC-05" Then
                    Ruta = "C:\Proyectos\Dropbox\Comidas\"
                    Fecha_Inventario = "01/01/2025"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-A" Then
                    Ruta = "D:\Cocina Aurora\Dropbox\Cocina Aurora\"
                    Fecha_Inventario = "18/06/2018"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-B" Then
                    Ruta = "D:\Sabor Brisa\Dropbox\Sabor Brisa\"
                    Fecha_Inventario = "12/06/2018"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-C" Then
                    Ruta = "C:\Fogon Central\Dropbox\Fogon Central\"
                    Fecha_Inventario = "19/03/2026"
                    Limite_Impresion = 21
                    ' Cantidad_Mesas is set only where a site needs a specific count. Restaurant
                    ' branches that omit it inherit the previous value, because the defaults above
                    ' do not touch it.
                    Cantidad_Mesas = 31

                ElseIf Nombre_Pc = "COCINA-D" Then
                    Ruta = "D:\Parrilla Delta\Dropbox\Parrilla Delta\"
                    Fecha_Inventario = "12/10/2020"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-E" Then
                    ' Repeats the same mode pair assigned at the top of the case, so this branch
                    ' ends in the same state as one that sets neither value.
                    Modo_App = 0
                    Modo_Instalador = "CM"
                    Ruta = "C:\Esquina Estrella\Dropbox\Esquina Estrella\"
                    Fecha_Inventario = "08/05/2026"

                ElseIf Nombre_Pc = "COCINA-F" Then
                    Ruta = "D:\Mirador Fenix\Dropbox\Mirador Fenix\"
                    Fecha_Inventario = "30/12/2020"
                    Limite_Impresion = 21
                    Cantidad_Mesas = 41

                ElseIf Nombre_Pc = "COCINA-G" Then
                    Ruta = "D:\Wok Galaxia\Dropbox\Wok Galaxia\"
                    Fecha_Inventario = "11/02/2021"
                    ' Both print limits are raised here, overriding the default of 21 given to
                    ' Limite_Impresion before the chain.
                    Limite_Impresion = 31
                    Limite_Impresion_2 = 31

                ElseIf Nombre_Pc = "COCINA-G2" Then
                    ' Shares its parent folder with COCINA-G but points at an Auxiliar subfolder,
                    ' so the two machines keep separate data under one root.
                    Ruta = "D:\Wok Galaxia\Dropbox\Wok Galaxia\Auxiliar\"
                    Fecha_Inventario = "11/02/2021"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-H" Then
                    Ruta = "D:\Hacienda Horizonte\Dropbox\Hacienda Horizonte\"
                    Fecha_Inventario = "15/04/2021"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-I" Then
                    Ruta = "D:\Casa Iris\Dropbox\Casa Iris\"
                    Fecha_Inventario = "21/05/2021"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-J" Then
                    Ruta = "D:\Jardin Jade\Dropbox\Jardin Jade\"
                    Fecha_Inventario = "29/06/2021"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-K" Then
                    Ruta = "D:\Kiosco Koral\Dropbox\Kiosco Koral\"
                    Fecha_Inventario = "08/02/2022"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-L" Then
                    Ruta = "D:\Lucero Grill\Dropbox\Lucero Grill\"
                    Fecha_Inventario = "16/02/2022"
                    Limite_Impresion = 21
                    Limite_Impresion_2 = 31
                    Cantidad_Mesas = 31

                ElseIf Nombre_Pc = "COCINA-L2" Then
                    Ruta = "D:\Lucero Grill\Dropbox\Lucero Grill\Auxiliar\"
                    Fecha_Inventario = "16/02/2022"
                    ' Unlike COCINA-L, this branch sets no print limits. It keeps Limite_Impresion
                    ' at the default 21, and Limite_Impresion_2 keeps whatever value it held.
                    Cantidad_Mesas = 31

                ElseIf Nombre_Pc = "COCINA-M" Then
                    Ruta = "D:\Meson Mistral\Dropbox\Meson Mistral\"
                    ' No print limit is set, so this machine runs with the default
                    ' Limite_Impresion of 21.
                    Fecha_Inventario = "10/03/2022"

                ElseIf Nombre_Pc = "COCINA-N" Then
                    Ruta = "D:\Nube Sabrosa\Dropbox\Nube Sabrosa\"
                    Fecha_Inventario = "11/09/2022"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-O" Then
                    Ruta = "D:\Olivo Dorado\Dropbox\Olivo Dorado\"
                    Fecha_Inventario = "01/12/2022"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-H2" Then
                    Ruta = "D:\Hacienda Horizonte 2\Dropbox\Hacienda Horizonte 2\"
                    Fecha_Inventario = "30/01/2023"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "COCINA-P" Then
                    Ruta = "D:\Pergola Tostados\Dropbox\Pergola Tostados\"
                    Fecha_Inventario = "06/02/2023"
                    Limite_Impresion = 31

                ElseIf Nombre_Pc = "COCINA-Q" Then
                    Ruta = "D:\Quinta Colores\Dropbox\Quinta Colores\"
                    Fecha_Inventario = "16/03/2023"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "HELADOS-A" Then
                    Ruta = "D:\Helados Arcoiris\Dropbox\Helados Arcoiris\"
                    Fecha_Inventario = "17/04/2024"

                ElseIf Nombre_Pc = "HELADOS-B" Then
                    Ruta = "D:\Helados Boreal\Dropbox\Helados Boreal\"
                    Fecha_Inventario = "27/04/2024"

                ElseIf Nombre_Pc = "COCINA-R" Then
                    Ruta = "D:\Ruta Parrilla\Dropbox\Ruta Parrilla\"
                    Fecha_Inventario = "30/01/2025"

                ElseIf Nombre_Pc = "COCINA-L3" Then
                    Ruta = "C:\Lucero Grill Express\Dropbox\Lucero Grill Express\"
                    Fecha_Inventario = "14/04/2025"

                ElseIf Nombre_Pc = "HELADOS-C" Then
                    Ruta = "D:\Helados Cometa\Dropbox\Helados Cometa\"
                    Fecha_Inventario = "21/06/2025"

                ElseIf Nombre_Pc = "TIENDA-A" Then
                    ' Every branch that switches to Modo_App 3 also sets the "AM" installer mode
                    ' and a Cantidad_Mesas of 3.
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Calzado Atlas\Dropbox\Calzado Atlas\"
                    Fecha_Inventario = "01/01/2025"
                    Limite_Impresion = 21

                ElseIf Nombre_Pc = "TIENDA-C" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Vestir Cielo\Dropbox\Vestir Cielo\"
                    Fecha_Inventario = "20/08/2019"

                ElseIf Nombre_Pc = "FARMACIA-A" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Alba\Dropbox\Farmacia Alba\"
                    Fecha_Inventario = "09/09/2020"

                ElseIf Nombre_Pc = "FARMACIA-B" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Bosque\Dropbox\Farmacia Bosque\"
                    Fecha_Inventario = "05/01/2021"

                ElseIf Nombre_Pc = "TIENDA-D" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Estilo Duna\Dropbox\Estilo Duna\"
                    Fecha_Inventario = "21/05/2021"

                ElseIf Nombre_Pc = "TIENDA-E" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Bazar Eco\Dropbox\Bazar Eco\"
                    Fecha_Inventario = "28/07/2021"
                    ' Among the mode-3 branches, only a few raise Limite_Impresion to 31. The rest
                    ' keep the default 21.
                    Limite_Impresion = 31

                ElseIf Nombre_Pc = "TIENDA-F" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Calzado Faro\Dropbox\Calzado Faro\"
                    Fecha_Inventario = "01/09/2021"

                ElseIf Nombre_Pc = "FARMACIA-C" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Cedro\Dropbox\Farmacia Cedro\"
                    Fecha_Inventario = "26/01/2022"

                ElseIf Nombre_Pc = "TIENDA-G" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Boutique Gema\Dropbox\Boutique Gema\"
                    Fecha_Inventario = "27/06/2022"

                ElseIf Nombre_Pc = "TIENDA-H" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Pasos Halcon\Dropbox\Pasos Halcon\"
                    Fecha_Inventario = "06/07/2022"

                ElseIf Nombre_Pc = "TIENDA-I" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Belleza Isla\Dropbox\Belleza Isla\"
                    Fecha_Inventario = "24/07/2022"

                ElseIf Nombre_Pc = "FARMACIA-D" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Dalia\Dropbox\Farmacia Dalia\"
                    Fecha_Inventario = "26/07/2022"
                    Limite_Impresion = 31

                ElseIf Nombre_Pc = "TIENDA-J" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Zapatos Jaguar\Dropbox\Zapatos Jaguar\"
                    Fecha_Inventario = "30/12/2022"

                ElseIf Nombre_Pc = "FARMACIA-E" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Encino\Dropbox\Farmacia Encino\"
                    Fecha_Inventario = "17/01/2023"

                ElseIf Nombre_Pc = "TIENDA-K" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Bazar Kiwi\Dropbox\Bazar Kiwi\"
                    Fecha_Inventario = "12/10/2023"

                ElseIf Nombre_Pc = "FARMACIA-F" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Fresno\Dropbox\Farmacia Fresno\"
                    Fecha_Inventario = "05/03/2024"
                    Limite_Impresion = 31

                ElseIf Nombre_Pc = "FARMACIA-G" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Girasol\Dropbox\Farmacia Girasol\"
                    Fecha_Inventario = "02/05/2024"

                ElseIf Nombre_Pc = "DISTRIB-A" Then
                    ' Mode-2 branches pair Modo_App 2 with "TD" and always set Cantidad_Mesas to
                    ' 21.
                    Modo_App = 2
                    Modo_Instalador = "TD"
                    Cantidad_Mesas = 21
                    Ruta = "D:\Distribuidora Andes\Dropbox\Distribuidora Andes\"
                    Fecha_Inventario = "19/09/2022"

                ElseIf Nombre_Pc = "TIENDA-L" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Postres Luna\Dropbox\Postres Luna\"
                    Fecha_Inventario = "24/01/2024"

                ElseIf Nombre_Pc = "TIENDA-M" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "C:\Bienestar Magnolia\Dropbox\Bienestar Magnolia\"
                    Fecha_Inventario = "28/05/2024"
                ElseIf Nombre_Pc = "TIENDA-M2" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "C:\Magnolia Tienda\Dropbox\Magnolia Tienda\"
                    Fecha_Inventario = "07/07/2026"
                ElseIf Nombre_Pc = "DISTRIB-B" Then
                    Modo_App = 2
                    Modo_Instalador = "TD"
                    Cantidad_Mesas = 21
                    Ruta = "D:\Distribuidora Bahia\Dropbox\Distribuidora Bahia\"
                    Fecha_Inventario = "07/07/2026"
                ElseIf Nombre_Pc = "TIENDA-N" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "C:\Atelier Nova\Dropbox\Atelier Nova\"
                    Fecha_Inventario = "14/08/2024"

                ElseIf Nombre_Pc = "TIENDA-O" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Deportes Orion\Dropbox\Deportes Orion\"
                    Fecha_Inventario = "13/09/2024"

                ElseIf Nombre_Pc = "TIENDA-P" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Zapatillas Pampa\Dropbox\Zapatillas Pampa\"
                    Fecha_Inventario = "09/10/2024"

                ElseIf Nombre_Pc = "TIENDA-P2" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    ' Unlike most entries, this folder sits under a user profile rather than a
                    ' drive-root folder. Ruta is used exactly as written, so the profile path must
                    ' exist on that machine.
                    Ruta = "C:\Users\usuario\Dropbox\Zapatillas Pampa Sur\"
                    Fecha_Inventario = "09/10/2024"

                ElseIf Nombre_Pc = "FARMACIA-H" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Hierba\Dropbox\Farmacia Hierba\"
                    Fecha_Inventario = "10/10/2024"

                ElseIf Nombre_Pc = "TIENDA-Q" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Vitrina Quetzal\Dropbox\Vitrina Quetzal\"
                    Fecha_Inventario = "21/10/2024"

                ElseIf Nombre_Pc = "FARMACIA-I" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Ibis\Dropbox\Farmacia Ibis\"
                    Fecha_Inventario = "15/11/2024"

                ElseIf Nombre_Pc = "TIENDA-B" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Deportes Bravo\Dropbox\Deportes Bravo\"
                    Fecha_Inventario = "10/01/2025"

                ElseIf Nombre_Pc = "TIENDA-A2" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Calzado Atlas Norte\Dropbox\Calzado Atlas Norte\"
                    Fecha_Inventario = "10/01/2025"

                ElseIf Nombre_Pc = "TIENDA-O2" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Deportes Orion Sur\Dropbox\Deportes Orion Sur\"
                    Fecha_Inventario = "02/02/2025"

                ElseIf Nombre_Pc = "TIENDA-R" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Vestir Rubi\Dropbox\Vestir Rubi\"
                    Fecha_Inventario = "12/03/2025"

                ElseIf Nombre_Pc = "TIENDA-S" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Compras Sirena\Dropbox\Compras Sirena\"
                    Fecha_Inventario = "28/03/2025"

                ElseIf Nombre_Pc = "TIENDA-T" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Zapatos Trebol\Dropbox\Zapatos Trebol\"
                    Fecha_Inventario = "07/04/2025"

                ElseIf Nombre_Pc = "TIENDA-U" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Vitrina Umbral\Dropbox\Vitrina Umbral\"
                    Fecha_Inventario = "03/05/2025"

                ElseIf Nombre_Pc = "FARMACIA-J" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Junco\Dropbox\Farmacia Junco\"
                    Fecha_Inventario = "09/07/2025"

                ElseIf Nombre_Pc = "TIENDA-V" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Ropa Infantil Valle\Dropbox\Ropa Infantil Valle\"
                    Fecha_Inventario = "11/07/2025"

                ElseIf Nombre_Pc = "FARMACIA-K" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "D:\Farmacia Kala\Dropbox\Farmacia Kala\"
                    ' The last branches below follow the same shape: a mode pair, a
                    ' Cantidad_Mesas, a Ruta and a Fecha_Inventario, with no print limit, so
                    ' Limite_Impresion stays 21.
                    Fecha_Inventario = "6/10/2025"
                ElseIf Nombre_Pc = "TIENDA-W" Then
                    Modo_App = 3
                    Modo_Instalador = "AM"
                    Cantidad_Mesas = 3
                    Ruta = "C:\Bazar Wayra\Dropbox\Bazar Wayra\"
                    Fecha_Inventario = "25/04/2026"
                ElseIf Nombre_Pc = "DISTRIB-C" Then
                    Modo_App = 2
                    Modo_Instalador = "TD"
                    Cantidad_Mesas = 21
                    Ruta = "C:\Licores Cumbre\Dropbox\Licores Cumbre\"
                    Fecha_Inventario = "25/04/2026"
                ElseIf Nombre_Pc = "COCINA-S" Then
                    ' Restates the restaurant defaults explicitly and also sets Cantidad_Mesas,
                    ' which the defaults at the top leave untouched.
                    Modo_App = 0
                    Modo_Instalador = "CM"
                    Cantidad_Mesas = 21
                    Ruta = "C:\Sazon Sol\Dropbox\Sazon Sol\"
                    Fecha_Inventario = "18/06/2026"

                ElseIf IsNothing(Ruta) Then

                    ' ===== PC NO RECONOCIDA — Detener carga y dar soporte =====
                    Dim localTexto As String = "Hola, mi PC no está configurado para Callavia CM. " &
                                              "Necesito soporte. " &
                                              "Equipo: " & Nombre_Pc
                    ' This branch is reached only when no machine name matched and Ruta is still
                    ' Nothing. If Ruta already holds a path from earlier, an unknown machine falls
                    ' through silently, keeps the old path and has Restriccion cleared.
                    ' Uri.EscapeDataString percent-encodes the message for the query string, as
                    ' UTF-8 bytes; for example "Equipo: X" becomes "Equipo%3A%20X" and "á" becomes
                    ' "%C3%A1".
                    Dim localUrlWa As String = "https://wa.me/575550100000?text=" &
                                               Uri.EscapeDataString(localTexto)

                    ' MsgBox is modal, so the chat link below opens only after the user dismisses
                    ' this box, which matches the wording of the message. The title comes from
                    ' Nombre_Empresa.
                    MsgBox("Software no configurado " &
                           "correctamente." & vbCrLf & vbCrLf &
                           "Para soporte contacte a su " &
                           "proveedor por WhatsApp: " &
                           "555 010 0000" & vbCrLf & vbCrLf &
                           "Al cerrar este mensaje se abrirá " &
                           "WhatsApp con un mensaje " &
                           "predeterminado para que pueda " &
                           "enviarlo directamente.",
                           MsgBoxStyle.Critical,
                           Nombre_Empresa)

                    ' Opening the link can throw, for instance when no handler for the link is
                    ' available. The outer Catch turns that into a second attempt rather than an
                    ' unhandled error during startup.
                    Try
                        ' Passes the URL string to Process.Start so the system opens it with the
                        ' program registered for such links.
                        System.Diagnostics.Process.Start(localUrlWa)
                    Catch ex As Exception
                        ' The fallback drops the prefilled text and opens the plain chat link.
                        Try
                            ' Any error from this second attempt is swallowed by the empty Catch,
                            ' so the code always goes on to shut the application down.
                            System.Diagnostics.Process.Start(
                                "https://wa.me/575550100000")
                        Catch
                        End Try
                    End Try

                    ' ExitThread ends the message loop on the current thread and closes its forms,
                    ' but it does not stop this method at once, so the Return below is still
                    ' needed.
                    Application.ExitThread()
                    ' Leaving here skips the reset below, so Restriccion still reads "Carga" when
                    ' the method exits on this path.
                    Return
                End If
        End Select
        ' Runs after every case except the unknown-machine exit. A second call with no new value
        ' assigned therefore matches no Case and changes nothing.
        Restriccion = ""
    End Sub

End Module
