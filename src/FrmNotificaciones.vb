' Lists stored notifications of one type for the month and year of a chosen date. Load fills
' Cmb_Tipo with four type names that must match the Case labels in Llenar_Grid. Buscar_Click runs
' Llenar_Grid, which builds a query for that type into the shared Instruccion, loads the
' Notificaciones grid through Fun_Cargar_Tabla, and then formats and renames that type's columns.
' Option Compare Text makes the Select Case match regardless of letter case, so typing "apertura
' cajon" still selects the first branch.
Option Compare Text

Public Class FrmNotificaciones
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Holds the picked day with its time part removed; the query uses only its month and year.
    ''' </summary>
    Dim Fecha As Date

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so that the DPI settings apply to controls that already
        ' exist.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Buscar.ForeColor = Color_Label
        Buscar.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        ' These strings repeat the Case labels and the stored Tipo values, so renaming one
        ' requires renaming the others.
        Cmb_Tipo.Items.Add("Apertura Cajon")
        Cmb_Tipo.Items.Add("Arqueo Realizado")
        Cmb_Tipo.Items.Add("Modificacion Factura")
        Cmb_Tipo.Items.Add("Modificacion Orden")

    End Sub
    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        Call Llenar_Grid()
    End Sub
    Private Sub Llenar_Grid()

        ' ToShortDateString followed by CDate drops the time of day. Any day picked in a month
        ' gives the same rows, because only MONTH and YEAR reach the WHERE clause.
        Fecha = CDate(Dtp_Fecha.Value.ToShortDateString)
        ' Combo text that matches no Case label falls through the Select, and the grid keeps its
        ' previous contents.
        Dim Tipo_Notificacion As String = Cmb_Tipo.Text


        Select Case Tipo_Notificacion

            Case "Apertura Cajon"

                ' Each branch assigns Instruccion before calling Fun_Cargar_Tabla, and then looks
                ' up columns by name. A column used by name must stay in that branch's SELECT
                ' list.
                Instruccion = "SELECT Fecha, Hora, Usuario, Concepto,Detalle FROM Notificaciones "
                Instruccion += " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
                Instruccion += " AND (Tipo = '" & Tipo_Notificacion & "') "
                Instruccion += " ORDER BY Fecha DESC, Hora DESC"
                Call Fun_Cargar_Tabla(Notificaciones, "Registros")
                ' "hh:mm tt" shows a 12-hour time with an AM/PM marker.
                Notificaciones.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
                Notificaciones.AutoResizeColumns()
                ' This branch sizes the columns to their content first and then switches to Fill,
                ' so the columns stretch across the grid's width.
                Notificaciones.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill


            Case "Arqueo Realizado"

                Instruccion = "SELECT Fecha, Hora, Usuario, Concepto,Detalle  "
                Instruccion += ",Detalle_2,Valor,Valor_2,Valor_Actualizado,Cantidad,Fecha_Realizacion"
                Instruccion += " FROM Notificaciones "
                Instruccion += " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
                Instruccion += " AND (Tipo = '" & Tipo_Notificacion & "') "
                Instruccion += " ORDER BY Fecha DESC, Hora DESC"

                Call Fun_Cargar_Tabla(Notificaciones, "Registros")
                Notificaciones.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
                ' "c0" shows the value as currency with no decimal places.
                Notificaciones.Columns("Detalle").DefaultCellStyle.Format = "c0"
                Notificaciones.Columns("Detalle_2").DefaultCellStyle.Format = "c0"
                Notificaciones.Columns("Valor").DefaultCellStyle.Format = "c0"
                Notificaciones.Columns("Valor_2").DefaultCellStyle.Format = "c0"
                Notificaciones.Columns("Valor_Actualizado").DefaultCellStyle.Format = "c0"
                ' Only the header text changes; the code above and below still refers to the
                ' columns by their SELECT names.
                Notificaciones.Columns("Detalle").HeaderCell.Value = "Ingresos"
                Notificaciones.Columns("Detalle_2").HeaderCell.Value = "Egresos"
                Notificaciones.Columns("Valor").HeaderCell.Value = "Saldo Actual"
                Notificaciones.Columns("Valor_2").HeaderCell.Value = "Diferencia"
                Notificaciones.Columns("Valor_Actualizado").HeaderCell.Value = "Transferencias"
                Notificaciones.Columns("Cantidad").HeaderCell.Value = "Ingresos Anulados"
                ' DisplayedCells is set before AutoResizeColumns, so widths follow the visible
                ' rows rather than filling the grid.
                Notificaciones.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                Notificaciones.AutoResizeColumns()

            Case "Modificacion Factura"

                Instruccion = "SELECT Fecha, Hora, Usuario, Concepto, Detalle  "
                Instruccion += ",Detalle_2,Observacion,Fecha_Realizacion"
                Instruccion += " FROM Notificaciones "
                Instruccion += " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
                Instruccion += " AND (Tipo = '" & Tipo_Notificacion & "') "
                Instruccion += " ORDER BY Fecha DESC, Hora DESC"

                Call Fun_Cargar_Tabla(Notificaciones, "Registros")
                Notificaciones.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
                Notificaciones.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                Notificaciones.AutoResizeColumns()

            Case "Modificacion Orden"

                Instruccion = "SELECT Fecha, Hora, Usuario, Concepto,Detalle  "
                Instruccion += ",Cantidad,Valor,Detalle_2"
                Instruccion += " FROM Notificaciones "
                Instruccion += " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
                Instruccion += " AND (Tipo = '" & Tipo_Notificacion & "') "
                Instruccion += " ORDER BY Fecha DESC, Hora DESC"

                Call Fun_Cargar_Tabla(Notificaciones, "Registros")
                Notificaciones.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
                Notificaciones.Columns("Valor").DefaultCellStyle.Format = "c0"

                ' Detalle_2 gets the same time format as Hora and is shown under the header "Hora
                ' Impresa".
                Notificaciones.Columns("Detalle_2").DefaultCellStyle.Format = "hh:mm tt"
                Notificaciones.Columns("Detalle_2").HeaderCell.Value = "Hora Impresa"
                Notificaciones.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                Notificaciones.AutoResizeColumns()

        End Select


    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' Dispose after Close releases the form's resources once it has been closed.
        Close()
        Dispose()
    End Sub
    ''' <summary>
    ''' The key and focus events of TextBox1 and Cmb_Tipo go to the shared Fun_ helpers. Only the
    ''' TextBox1 KeyDown handler passes this form; the others pass Nothing or an empty string.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress

        Call Fun_Boton_Enter(sender, e, Nothing)

    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Tipo.KeyDown
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub


End Class
