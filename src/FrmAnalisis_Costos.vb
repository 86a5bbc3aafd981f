' Works out the day's cost and profit for the date chosen on FrmArqueo, and shows the result when
' the form loads. Quantities sold per product for that date come from Ingresos, leaving out rows
' marked Anulada. Each row's unit cost is looked up in Productos, and the total cost is built up
' across rows. Income is the sum of three totals read from FrmArqueo's text boxes. Instruccion is
' assigned just before each query helper is called. Option Compare Text makes string comparisons
' case-insensitive.
Option Compare Text

Public Class FrmAnalisis_Costos
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Fun_Alto_Filas(Ventas)
        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label

        ' Runs after the styling, so the grid already has its row height when it is filled.
        Calcular_Costo()
    End Sub
    Private Sub Calcular_Costo()
        Dim Fila As DataGridViewRow
        Dim Pro As String
        Dim Cant As Double
        Dim Fecha_Consulta As Date
        Dim Costo As Long
        Dim Ingresos As Long
        Dim Utilidad As Long

        ' The round trip through ToShortDateString drops the time part, so the date compares with
        ' Fecha by day alone.
        Fecha_Consulta = FrmArqueo.Dtp_Fecha.Value.ToShortDateString

        Costo = 0
        Ingresos = 0
        Utilidad = 0

        Instruccion = "SELECT Producto, SUM(Cantidad) as Cantidad FROM Ingresos "
        Instruccion &= " WHERE  Fecha = @FechaInicio AND Estado <> 'Anulada'"
        Instruccion &= " GROUP BY Producto"
        Ventas.DataSource = Fun_Consulta_Fecha("Registros", Fecha_Consulta)

        ' Unbound columns are added after binding, so each grid row gets empty Costo and Total
        ' cells to fill in below.
        Ventas.Columns.Add("Costo", "Costo")
        Ventas.Columns.Add("Total", "Total")

        Ventas.AutoResizeColumns()

        For Each Fila In Ventas.Rows
            Pro = Fila.Cells("Producto").Value
            Cant = Fila.Cells("Cantidad").Value

            Instruccion = "SELECT Costo FROM Productos "
            Instruccion &= " WHERE Producto = '" & Replace(Pro, "'", "''") & "'"
            Dim Consulta As DataTable = Fun_Cargar_Datos_Multiples("Datos")

            ' A product with no Productos row, or an empty cost, counts as zero cost.
            If Consulta.Rows.Count > 0 AndAlso Consulta.Rows(0).Item(0).ToString() <> "" Then
                ' For example, a quantity of 3 at a unit cost of 1500 adds 4500. Costo is a Long,
                ' so any fractional product is rounded when it is stored.
                Costo = Costo + Cant * Consulta.Rows(0).Item(0).ToString()
                Fila.Cells("Costo").Value = Format(CDec(Consulta.Rows(0).Item(0).ToString()), "$#,##0")
                Fila.Cells("Total").Value = Cant * Consulta.Rows(0).Item(0).ToString()
            Else
                Fila.Cells("Costo").Value = Format(0D, "$#,##0")
                Fila.Cells("Total").Value = Cant * 0
            End If
        Next

        Ingresos = FrmArqueo.Txt_Ingresos.Text
        Ingresos = Ingresos + FrmArqueo.Txt_Transferencias.Text
        Ingresos = Ingresos + FrmArqueo.Txt_Creditos.Text
        Utilidad = Ingresos - Costo

        Txt_Costos.Text = Costo
        Txt_Ingresos.Text = Ingresos
        Txt_Utilidad.Text = Utilidad
        ' Guards against dividing by zero. For example, income of 10000 and cost of 4500 give a
        ' profit of 5500, shown as 55%.
        Txt_Porcentaje.Text = If(Ingresos <> 0, Format(Utilidad / Ingresos, "#0%"), Format(0, "#0%"))
        Ventas.Columns("Costo").DefaultCellStyle.Format = "c0"
        Ventas.Columns("Producto").Width = "250"
        Ventas.Columns("Cantidad").Width = "70"
        Ventas.Columns("Costo").Width = "100"
        Ventas.Columns("Total").Width = "120"
        Ventas.Columns("Total").DefaultCellStyle.Format = "c0"
    End Sub


    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Costos.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Costos.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs)
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs)
        Fun_Cmb_Leave(sender, e, "")
    End Sub

    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Costos.TextChanged, Txt_Utilidad.TextChanged, Txt_Ingresos.TextChanged
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub
End Class
