' Scores how consistently the business used the system in the month picked in Dtp_Fecha, and lets
' an advisor record equipment and visits online. On load, LlenarGrid queries sale days, cash
' counts (arqueos), inventory checks and damaged stock, and writes each result as a percentage
' into text boxes. Calcular_Puntaje then turns those texts back into a score out of 10. A timer
' fills the progress bar one step per tick up to that score and picks a message. Query text passes
' through the shared Instruccion, and each step reads the boxes the step before it wrote, so the
' order LlenarGrid follows must be kept.
Option Compare Text
Imports System
Imports System.Data
Public Class FrmProgreso
    ''' <summary>
    ''' Form-level date. At load it is set to the picked date without its time; when equipment is
    ''' added it is set to today, and that value is sent with the new equipment.
    ''' </summary>
    Dim Fecha As Date
    ''' <summary>
    ''' Remaining progress steps. It starts at the whole-number score and counts down once per timer
    ''' tick.
    ''' </summary>
    Dim Tiempo As Integer

    Public Sub New()
        InitializeComponent()
        ' Comes after InitializeComponent so the designer's controls exist when the DPI settings
        ' are applied to the form.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = Color_Fondo
        Me.Text = "Validacion Progreso " & Nombre_Empresa
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form

        Asesor.ForeColor = Color_Label
        Asesor.BackColor = Color_Form

        Confirmar_Hora.ForeColor = Color_Label
        Confirmar_Hora.BackColor = Color_Form

        Agregar_Equipo.ForeColor = Color_Label
        Agregar_Equipo.BackColor = Color_Form

        Eliminar_Equipo.ForeColor = Color_Label
        Eliminar_Equipo.BackColor = Color_Form_Oscuro

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label

        Label10.ForeColor = Color_Label
        Label12.ForeColor = Color_Label
        Label13.ForeColor = Color_Label
        Label14.ForeColor = Color_Label
        Label15.ForeColor = Color_Label
        Label16.ForeColor = Color_Label
        Label17.ForeColor = Color_Label
        Label18.ForeColor = Color_Label
        Label20.ForeColor = Color_Label
        Label21.ForeColor = Color_Label


        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form

        Label10.BackColor = Color_Form
        Label12.BackColor = Color_Form
        Label13.BackColor = Color_Form
        Label14.BackColor = Color_Form
        Label15.BackColor = Color_Form
        Label16.BackColor = Color_Form
        Label17.BackColor = Color_Form
        Label18.BackColor = Color_Form
        Label20.BackColor = Color_Form
        Label21.BackColor = Color_Form
        ' Going through ToShortDateString and back to Date drops the time part of the picked
        ' value.
        Fecha = Dtp_Fecha.Value.ToShortDateString
        Cmb_Tipo.Items.Add("Cajon")
        Cmb_Tipo.Items.Add("Impresora")
        Cmb_Tipo.Items.Add("Impresora 2")
        Cmb_Tipo.Items.Add("Impresora 3")
        Cmb_Tipo.Items.Add("PC")
        Cmb_Tipo.Items.Add("Conector")
        Cmb_Tipo.Items.Add("Monitor")
        Cmb_Tipo.Items.Add("Lector")
        Cmb_Tipo.Items.Add("Otro")

        Cmb_Propietario.Items.Add("Callavia")
        Cmb_Propietario.Items.Add("Propio")

        Cmb_Item.Items.Add("Productos")
        Cmb_Item.Items.Add("Ventas")
        Cmb_Item.Items.Add("Clientes")
        Cmb_Item.Items.Add("Ingresos")
        Cmb_Item.Items.Add("Creditos")
        Cmb_Item.Items.Add("Egresos")
        Cmb_Item.Items.Add("Arqueo")
        Cmb_Item.Items.Add("Usuarios")
        Cmb_Item.Items.Add("Inventario")
        Cmb_Item.Items.Add("Insumos")
        Cmb_Item.Items.Add("Costos")
        Cmb_Item.Items.Add("Promos")


        Cmb_Marca.Items.Add("SAT")
        Cmb_Marca.Items.Add("Digital Pos")
        Cmb_Marca.Items.Add("Epson")
        Cmb_Marca.Items.Add("Otra")


        ' Detaching a TabPage from its TabControl hides it. The equipment and advisory pages are
        ' attached again only by Asesor_Click and Agregar_Click.
        Tbp_Asesorias.Parent = Nothing
        Tbp_Equipos.Parent = Nothing
        Tbp_Datos.Parent = Nothing
        LlenarGrid()

        Txt_Negocio.Text = Nombre_Empresa
        ' Copies the score LlenarGrid has just computed. Buscar later recomputes Txt_Puntaje but
        ' does not refresh this box.
        Txt_Puntaje_Visor.Text = Txt_Puntaje.Text

    End Sub
    ''' <summary>
    ''' Computes the four monthly indicators for the month and year of Dtp_Fecha, then the score.
    ''' Every rate is divided by the number of distinct sale days; when there are none, the rates
    ''' stay at zero instead of dividing.
    ''' </summary>
    Private Sub LlenarGrid()
        Dim Num_Ventas As Int32
        Dim Num_Arqueos As Int32
        Dim Num_Confirmacion As Int32
        Dim Daños_Total As Int32
        Dim Daños_Segun_Ventas As Single = 0.01
        Dim Ventas As Int32 = 0
        Dim Diferencia_Inventario_Total As Integer
        Dim Puntaje_Diferencia_Inventario As Integer = 5000
        Dim Indicador_Posible_Ventas As Int32 = 0
        Dim Arqueo As Single
        Dim Confirmacion As Single
        Dim Porcenatje_Diferencia_Inventario As Single
        Dim Porcentaje_Daño As Single
        Dim Fecha_Validar As Date = Dtp_Fecha.Value
        ' Grouping by Fecha makes one row per distinct sale date, so the row count, not the COUNT
        ' column, is the number of days with sales. The query is placed in Instruccion before the
        ' Fun_Consulta_Fecha calls that follow.
        Instruccion = "SELECT COUNT(Fecha) as Ventas FROM Ingresos "
        Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha_Validar) & " AND YEAR(Fecha) =  " & Year(Fecha_Validar)
        Instruccion = Instruccion & " GROUP BY Fecha"
        Txt_Ventas.Text = Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows.Count
        Num_Ventas = Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows.Count

        ' Without GROUP BY this returns one row: the number of cash counts and the sum of their
        ' differences.
        Instruccion = "SELECT COUNT(Fecha) as Arqueos, SUM(Diferencia) as Diferencia FROM Arqueo "
        Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha_Validar) & " AND YEAR(Fecha) =  " & Year(Fecha_Validar)
        Num_Arqueos = Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows(0).Item(0).ToString
        ' SUM gives NULL when the month has no cash counts. That reads as an empty string, so the
        ' difference then stays 0.
        If Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows(0).Item(1).ToString <> "" Then
            Indicador_Posible_Ventas = Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows(0).Item(1).ToString
        End If
        Txt_Diferencia_Total.Text = Indicador_Posible_Ventas

        ' Again grouped by date, so the row count is the number of distinct days with an inventory
        ' check.
        Instruccion = "SELECT COUNT(Fecha) as Confirmacion FROM Verificacion_Inventario "
        Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha_Validar) & " AND YEAR(Fecha) =  " & Year(Fecha_Validar)
        Instruccion = Instruccion & " GROUP BY Fecha"

        Num_Confirmacion = Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows.Count
        ' These are ratios of days; for example, 18 cash counts over 20 sale days shows 90%. More
        ' than one count per day can push this above 100%.
        If Num_Ventas <> 0 Then Arqueo = Num_Arqueos / Num_Ventas
        Txt_Arqueo.Text = Format(Arqueo, "#0%")
        If Num_Ventas <> 0 Then Confirmacion = Num_Confirmacion / Num_Ventas
        Txt_Inventario.Text = Format(Confirmacion, "#0%")

        If Num_Ventas <> 0 Then
            ' The Integer target rounds the average difference per sale day to a whole number.
            Diferencia_Inventario_Total = Indicador_Posible_Ventas / Num_Ventas
        Else
            Diferencia_Inventario_Total = 0
        End If
        ' The average arqueo difference per sale day is compared with 5000. For example, 12,000
        ' over 20 days gives 600; then 600 / 5000 = 0.12, which shows as 88%. Negative averages
        ' count by their size; an average of zero shows as 100%, and 5000 or more shows as 0%.
        If Diferencia_Inventario_Total <> 0 Then
            Porcenatje_Diferencia_Inventario = Math.Abs(Diferencia_Inventario_Total) / Puntaje_Diferencia_Inventario
            If Porcenatje_Diferencia_Inventario > 1 Then
                Porcenatje_Diferencia_Inventario = 1
            End If
        End If
        Txt_Diferencia.Text = Format(1 - Porcenatje_Diferencia_Inventario, "#0%")
        ' Calcular_Daños must run first. It writes the summed cost of damaged stock, built from
        ' negative quantities, into Txt_Daños_Totales, which is read back on the next line.
        Calcular_Daños()
        Daños_Total = Txt_Daños_Totales.Text
        ' Total sales of the month, leaving out annulled ones. The damage allowance is 1% of this.
        Instruccion = "SELECT SUM(Total) FROM Ingresos "
        Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha_Validar) & " AND YEAR(Fecha) =  " & Year(Fecha_Validar)
        Instruccion = Instruccion & " AND Estado <> 'Anulada'   "
        If Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows(0).Item(0).ToString <> "" Then
            Ventas = Fun_Consulta_Fecha("Registros", Fecha_Validar).Rows(0).Item(0).ToString
        End If
        Daños_Segun_Ventas = Ventas * Daños_Segun_Ventas
        ' Adding the negative damage total leaves the unused part of the allowance. For example,
        ' sales of 2,000,000 give an allowance of 20,000; damages of -5,000 leave 15,000, and
        ' 15,000 / 20,000 shows 75%. Damage beyond the allowance goes below zero and is clamped to
        ' 0%.
        Porcentaje_Daño = Daños_Segun_Ventas - (Daños_Total * -1)
        ' With no sales the division is skipped, so the value is just the damage total. The clamp
        ' below turns that into 0% when it is negative.
        If Daños_Segun_Ventas <> 0 Then Porcentaje_Daño = Porcentaje_Daño / Daños_Segun_Ventas
        If Porcentaje_Daño < 0 Then
            Porcentaje_Daño = 0
        End If
        Txt_Daños.Text = Format(Porcentaje_Daño, "#0%")
        Calcular_Puntaje()
    End Sub
    ''' <summary>
    ''' Adds up the cost of the stock taken out as damage or damage adjustment in the picked month,
    ''' and writes the total to Txt_Daños_Totales.
    ''' </summary>
    Private Sub Calcular_Daños()
        Dim Tipo_Daño As String = "Daño"
        Dim Tipo_Ajuste_Daño As String = "Ajuste-Daño"
        Dim Datos As New DataTable
        Dim Insumo As String
        Dim Cantidad As Int32 = 0
        Dim Costo As Decimal = 0
        Dim Suma As Int32 = 0
        Instruccion = "SELECT Insumo, SUM(Cantidad) as Cantidad FROM Movimientos_Inventario "
        ' This filters on the month chosen in Dtp_Fecha, the same month LlenarGrid uses.
        ' Cantidad < 0 keeps only outgoing damage
        ' movements.
        Instruccion += " WHERE  MONTH(Fecha) =  " & Month(Dtp_Fecha.Value) & " AND  YEAR(Fecha) = " & Year(Dtp_Fecha.Value) & " AND Cantidad < 0 "
        Instruccion += " AND (Tipo = '" & Tipo_Daño & "' OR Tipo = '" & Tipo_Ajuste_Daño & "') GROUP BY Insumo"
        Datos = Fun_Cargar_Datos_Multiples("Registros")
        For Each row As DataRow In Datos.Rows
            ' row(1) is the summed negative quantity for this insumo, so its product with the cost
            ' is negative.
            Insumo = row(0)
            Cantidad = row(1)
            Costo = 0
            Try
                Comando.CommandType = CommandType.Text
                Comando.Connection = Conexion_Datos
                Comando.Parameters.Clear()
                ' The grouped result is already in Datos, so reusing Instruccion and the shared
                ' Comando for the cost lookup does not change the rows being looped over.
                Instruccion = "SELECT Costo FROM Insumos WHERE Insumo = @Insumo"
                Comando.CommandText = Instruccion
                Dim Parametro = Comando.CreateParameter()
                Parametro.ParameterName = "@Insumo"
                Parametro.Value = Insumo
                Comando.Parameters.Add(Parametro)
                Lector = Comando.ExecuteReader
                If Lector.HasRows Then
                    ' If several rows match, the last non-null cost is the one used. An insumo
                    ' with no cost row keeps Costo at 0 and adds nothing.
                    While Lector.Read
                        If Not IsDBNull(Lector.GetValue(0)) Then
                            Costo = Lector.GetValue(0)

                        End If
                    End While
                End If
                Lector.Close()
                Comando.Parameters.Clear()
                ' The Decimal product is added into an Int32, so the running sum is rounded to
                ' whole units.
                Suma += Cantidad * Costo
                Txt_Daños_Totales.Text = Suma
                If Txt_Daños_Totales.Text = "" Then
                    Txt_Daños_Totales.Text = 0
                End If
            Catch EX As Exception
                MsgBox(EX.ToString)
            End Try
        Next
        ' With no damage rows the loop never writes the box, so 0 is set here.
        If Datos.Rows.Count = 0 Then
            Txt_Daños_Totales.Text = 0
        End If

    End Sub

    ''' <summary>
    ''' Turns the four percentage texts into a score out of 10. Val reads the leading digits, so
    ''' "90%" becomes 0.9, and each rate is weighted by 2.5. The difference rate counts only when
    ''' the cash-count part reaches 1.25 (50%), and the damage rate only when the inventory part
    ''' does. For example, cash counts at 80% (2.0), inventory at 40% (1.0), difference at 88% (2.2)
    ''' and damage at 75% give 5.20, because the damage part is dropped.
    ''' </summary>
    Private Sub Calcular_Puntaje()
        Dim Arqueo As Single = (Val(Txt_Arqueo.Text) / 100)
        Dim Inventario As Single = (Val(Txt_Inventario.Text) / 100)
        Arqueo *= 2.5
        Inventario *= 2.5
        Dim Diferencia As Single
        Dim Daño As Single

        If Arqueo >= 1.25 Then
            Diferencia = (Val(Txt_Diferencia.Text) / 100)
            If Diferencia > 0 Then
                Diferencia *= 2.5
            Else
                Diferencia = 0
            End If

        Else
            Diferencia = 0
        End If
        If Inventario >= 1.25 Then
            Daño = (Val(Txt_Daños.Text) / 100)
            If Daño > 0 Then
                Daño *= 2.5
            Else
                Daño = 0
            End If
        Else
            Daño = 0
        End If
        Dim Total As Double = (Arqueo + Inventario + Diferencia + Daño)
        Txt_Puntaje.Text = Format(CDec(Total), "##,##0.00")
    End Sub
    ''' <summary>
    ''' A second Load handler. It reads the score text as a whole number, so Txt_Puntaje must
    ''' already hold the score from LlenarGrid. The bar maximum of 10 matches the top of the score
    ''' scale.
    ''' </summary>
    Private Sub Intro_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Tiempo = Txt_Puntaje.Text
        ProgressBar1.Maximum = 10
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick_1(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The score is rounded to a whole number, so the bands below test integers: 7.6 becomes 8
        ' and gets the third message. A rounded score above 10 matches no band and leaves the
        ' message unchanged.
        Dim final As Double = CInt(Txt_Puntaje.Text)
        ' Each tick moves the bar one step until Tiempo reaches zero. The timer is not stopped, so
        ' afterwards every tick sets the same message again.
        If Tiempo > 0 Then
            Tiempo = Tiempo - 1
            ProgressBar1.Increment(1)
        ElseIf Tiempo = 0 Then
            If final <= 3 Then
                Rch_Mensaje.Text = "Necesitas programar cuanto antes una visita con tu asesor de Callavia Digital"
            ElseIf final > 3 And final <= 6 Then
                Rch_Mensaje.Text = "Debemos mejorar en varios aspectos, comunicate con tu asesor de Callavia Digital para programar una visita."
            ElseIf final > 6 And final <= 8 Then
                Rch_Mensaje.Text = "Lo estan haciendo muy bien, estan trabajando a niveles increibles."
            ElseIf final > 8 And final <= 9.9 Then
                Rch_Mensaje.Text = "La perfeccion no existe, pero si hubiera algo parecido, seria la forma como estan utilizando el software. Muy Buena Trabajo"
            ElseIf final = 10 Then
                Rch_Mensaje.Text = "Excelente trabajo, han alcanzado un nivel que garantiza que su trabajo rendira frutos, son un ejemplo"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs a network connection. It shows the advisor key box, connects to the online
    ''' configuration and data stores, rebuilds the five equipment columns, and loads the equipment
    ''' and today's advisories.
    ''' </summary>
    Private Sub Conexion_Online()
        If My.Computer.Network.IsAvailable Then
            Txt_Clave_Asesor.Visible = True
            Asesor.Visible = True
            Txt_Clave_Asesor.Focus()
            ' Today's date, with each slash replaced by a dash, is the value passed when loading
            ' today's advisories.
            Dim Dia As String = Now.ToShortDateString.Replace("/", "-")
            Funciones.Conectar_BD_Online_Configuracion()
            Funciones.Conectar_BD_Online()

            ' Rows and columns are cleared first so repeated clicks on Mostrar do not add the
            ' columns twice.
            Equipos.Rows.Clear()
            Equipos.Columns.Clear()

            Equipos.Columns.Add("Fecha", "Fecha")
            Equipos.Columns.Add("Tipo", "Tipo")
            Equipos.Columns.Add("Marca", "Marca")
            Equipos.Columns.Add("Propietario", "Propietario")
            Equipos.Columns.Add("Serial", "Serial")

            Funciones.Cargar_Tabla_Equipos_Online()
            Funciones.Cargar_Realizacion_Asesorias_Online(Nombre_Empresa, Dia)
        Else
            MsgBox("Verifique su conexion a internet para poder acceder al reporte de visitas", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)
        End If
    End Sub

    Private Sub Mostrar_Click(sender As Object, e As EventArgs) Handles Mostrar.Click
        Conexion_Online()
    End Sub

    ''' <summary>
    ''' Adds equipment online only when type, owner, brand and serial are all filled. Otherwise the
    ''' click does nothing and shows no message.
    ''' </summary>
    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar_Equipo.Click
        ' This sets the form-level Fecha used as the date of the new equipment.
        Fecha = Now.ToShortDateString
        Dim Tipo As String = Cmb_Tipo.Text
        Dim Propietario As String = Cmb_Propietario.Text
        Dim Marca As String = Cmb_Marca.Text
        Dim Serial As String = Txt_Serial.Text

        If Tipo <> "" And Propietario <> "" And Marca <> "" And Serial <> "" Then
            ' The grid is emptied before Cargar_Tabla_Equipos_Online is called to fill it again
            ' after the insert.
            If Equipos.RowCount > 0 Then
                Equipos.Rows.Clear()
            End If
            Agregar_Equipos_Online(Tipo, Propietario, Marca, Serial, Fecha)
            Cargar_Tabla_Equipos_Online()
            ' The advisory page needs at least two equipment rows. It is attached only when the
            ' count is exactly two and the container holds two pages, so it is not added a second
            ' time.
            If Equipos.RowCount < 2 Then
                Tbp_Asesorias.Parent = Nothing
            ElseIf Equipos.RowCount = 2 And Tbp_Progreso_Contenedor.TabPages.Count = 2 Then
                Tbp_Asesorias.Parent = Tbp_Progreso_Contenedor
            End If
            Cmb_Tipo.ResetText()
            Cmb_Propietario.ResetText()
            Cmb_Marca.ResetText()
            Txt_Serial.Clear()
            Cmb_Tipo.Focus()
            MsgBox("Equipo agregado correctamente", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Callavia Digital 360")
        End If

    End Sub
    Private Sub Eliminar_Equipo_Click(sender As Object, e As EventArgs) Handles Eliminar_Equipo.Click

    End Sub

    ''' <summary>
    ''' Logs a visit in two steps. The first click, with both time boxes empty, records the start; a
    ''' later click records the end and sends the scores as they appear on screen. Once both boxes
    ''' are filled, clicks do nothing.
    ''' </summary>
    Private Sub Confirmar_Hora_Click(sender As Object, e As EventArgs) Handles Confirmar_Hora.Click
        Dim Dia As String = Now.ToShortDateString.Replace("/", "-")
        Dim Hora_Inicio As String
        Dim Hora_Final As String
        ' This local Asesor hides the form's Asesor button inside this method.
        Dim Asesor As String = Txt_Asesor.Text
        If Txt_Hora_Inicio.Text = "" And Txt_Hora_Final.Text = "" Then
            ' The "t" format gives one letter of the AM/PM mark, which is widened here; for
            ' example, "09:15 a" becomes "09:15 AM".
            Hora_Inicio = Format(Now, "hh:mm t")
            Hora_Inicio = Hora_Inicio.ToString.Replace("p", "PM").Replace("a", "AM")
            Txt_Hora_Inicio.Text = Hora_Inicio
            Agregar_Asesorias_Online(Dia, Hora_Inicio)
        ElseIf Txt_Hora_Inicio.Text <> "" And Txt_Hora_Final.Text = "" Then
            Dim Consecutivo As String = Txt_Consecutivo.Text
            ' The end time is refused while Txt_Consecutivo is empty.
            If Consecutivo = "" Then
                MsgBox("La asesoria no puede finalizarse al mismo tiempo que se le dio inicio", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Callavia Digital 360")
                Exit Sub
            End If
            Hora_Inicio = Txt_Hora_Inicio.Text
            Hora_Final = Format(Now, "hh:mm t")
            Hora_Final = Hora_Final.ToString.Replace("p", "PM").Replace("a", "AM")
            Txt_Hora_Final.Text = Hora_Final
            Dim Item As String = ""
            Dim Arqueo As String = Txt_Arqueo.Text
            Dim Diferencia As String = Txt_Diferencia.Text
            Dim Inventario As String = Txt_Inventario.Text
            Dim Daño As String = Txt_Daños.Text
            Dim Puntaje As String = Txt_Puntaje.Text
            Agregar_Asesorias_Online_2(Consecutivo, Dia, Hora_Inicio, Hora_Final, Asesor, Item, Arqueo, Diferencia, Inventario, Daño, Puntaje)

            MsgBox("Asesoria agregada correctamente", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Callavia Digital 360")
        End If

    End Sub

    ''' <summary>
    ''' Option Compare Text makes these key comparisons ignore case. A matching key shows the
    ''' equipment page, adds the advisory page when there are at least two equipment rows, and fills
    ''' Txt_Asesor with the name tied to that key.
    ''' </summary>
    Private Sub Asesor_Click(sender As Object, e As EventArgs) Handles Asesor.Click
        If Txt_Clave_Asesor.Text = "CLAVE_ASESOR_1" Or Txt_Clave_Asesor.Text = "CLAVE_ASESOR_2" Or Txt_Clave_Asesor.Text = "CLAVE_ASESOR_3" Then

            Tbp_Equipos.Parent = Tbp_Progreso_Contenedor
            If Equipos.RowCount >= 2 Then
                Tbp_Asesorias.Parent = Tbp_Progreso_Contenedor
            End If

            If Equipos.RowCount < 2 Then
                Tbp_Asesorias.Parent = Nothing
            Else
                Tbp_Asesorias.Parent = Tbp_Progreso_Contenedor
            End If

            If Txt_Clave_Asesor.Text = "CLAVE_ASESOR_1" Then
                Txt_Asesor.Text = "Carlos Mendoza"
            End If
            If Txt_Clave_Asesor.Text = "CLAVE_ASESOR_2" Then
                Txt_Asesor.Text = "Andres Ortiz"
            End If
            If Txt_Clave_Asesor.Text = "CLAVE_ASESOR_3" Then
                Txt_Asesor.Text = "Mario Castro"
            End If
        Else
            ' A wrong key is cleared and focus returns to the box so it can be typed again.
            Txt_Clave_Asesor.Text = ""
            MsgBox("Clave incorrecta, verifique e intente nuevamente", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, "Callavia Digital 360")
            Txt_Clave_Asesor.Focus()
        End If

    End Sub
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Enter, arrow keys, Enter in a combo and leaving a combo are all passed to shared helpers. Me
    ''' is passed only for arrow navigation.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Clave_Asesor.KeyPress, Txt_Arqueo.KeyPress, Txt_Serial.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Clave_Asesor.KeyDown, Txt_Arqueo.KeyDown, Txt_Serial.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Item.KeyDown, Cmb_Marca.KeyDown, Cmb_Propietario.KeyDown, Cmb_Tipo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Item.Leave, Cmb_Marca.Leave, Cmb_Propietario.Leave, Cmb_Tipo.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub
    ''' <summary>
    ''' Both totals get the shared money format whenever their text changes, including when
    ''' LlenarGrid or Calcular_Daños writes them.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Diferencia_Total.TextChanged, Txt_Daños_Totales.TextChanged
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub


    ''' <summary>
    ''' Recomputes the indicators and the score for the date now in Dtp_Fecha. The progress bar and
    ''' Tiempo are not reset.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        LlenarGrid()
    End Sub
End Class
