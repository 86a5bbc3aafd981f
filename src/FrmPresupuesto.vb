' Builds a monthly budget view for the month and year picked in Dtp_Fecha. Product sales that are
' not 'Anulada' go into one grid, with their sum shown as projected income. Each supply's required
' quantity is then derived from how much of it each assigned product uses times that product's
' sales, scaled by a per-supply factor and costed. Every query is built in the shared Instruccion
' variable just before the helper that runs it, so the order of assignment and call matters.
' Option Compare Text makes the string comparisons below case-insensitive.
Option Compare Text
Option Strict Off
Public Class FrmPresupuesto

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = Color_Fondo

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        LlenarGrid()
    End Sub
    Private Sub LlenarGrid()

        ' The date is round-tripped through its short-date text, but only its month and year are
        ' used in the filters below.
        Dim Fecha_Buscar As Date = Me.Dtp_Fecha.Value.ToShortDateString
        Dim Total_Egresos As Integer
        Dim Cantidad As Integer
        Dim Insumo As String
        Dim Producto As String
        Dim Dt As DataTable
        Dim Rw As DataRow
        Dim Row As DataGridViewRow

        ' -------------------------------------------------------------------------------
        '   INGRESOS
        ' -------------------------------------------------------------------------------
        Instruccion = "SELECT Producto, SUM(Cantidad) as Cantidad, SUM(Total) as Total FROM Ingresos "
        Instruccion &= " WHERE  MONTH(Fecha) =  " & Month(Fecha_Buscar) & " AND YEAR(Fecha) =  " & Year(Fecha_Buscar)
        Instruccion &= " AND Estado <> 'Anulada' "
        ' Grouping by Producto alone gives a product one row across all states that are not 'Anulada'.
        Instruccion &= " GROUP BY Producto "

        ' No query is passed as an argument; the helper is called right after Instruccion is fully
        ' built, and the next step rebuilds it.
        Fun_Cargar_Tabla(Ventas_Proyectadas, "Registros")
        Ventas_Proyectadas.Columns.Item("Total").DefaultCellStyle.Format = "c0"

        Instruccion = "SELECT  SUM(Total) as Total FROM Ingresos "
        Instruccion &= " WHERE  MONTH(Fecha) =  " & Month(Fecha_Buscar) & " AND YEAR(Fecha) =  " & Year(Fecha_Buscar)
        Instruccion &= " AND Estado <> 'Anulada' "

        ' SUM returns a single row, so cell (0,0) is the month's total income, or empty text when
        ' no sale matches.
        Me.Txt_Ingresos_Proyectados.Text = Fun_Consulta_Fecha("Registros", Fecha_Buscar).Rows(0).Item(0).ToString

        ' -------------------------------------------------------------------------------
        '   COMPRAS
        ' -------------------------------------------------------------------------------
        Instruccion = "SELECT Insumo,Costo "
        Instruccion &= " FROM Insumos "

        Fun_Cargar_Tabla(Me.Insumos, "Datos")
        ' Sorting before the loop makes supplies get processed and listed alphabetically.
        Me.Insumos.Sort(Me.Insumos.Columns("Insumo"), System.ComponentModel.ListSortDirection.Ascending)
        Me.Insumos.Columns.Add("Cantidad", "Cantidad")
        Me.Insumos.Columns.Add("Variacion", "Variacion")
        Me.Insumos.Columns.Add("Total", "Total")
        Me.Insumos.Columns.Add("Unidades", "Unidades")
        Me.Insumos.Columns.Item("Total").DefaultCellStyle.Format = "c0"
        Me.Insumos.Columns.Item("Unidades").DefaultCellStyle.Format = "c"

        For Each Row In Me.Insumos.Rows

            Insumo = Row.Cells("Insumo").Value
            ' Buscar cuales son las ventas
            Instruccion = "SELECT Producto, Cantidad "
            Instruccion &= " FROM Insumos_Asignados "
            Instruccion &= " WHERE  Insumo='" & Replace(Insumo, "'", "''") & "'"

            Dt = Fun_Cargar_Datos_Multiples("Datos")
            ' The added column becomes index 2, after Producto (0) and Cantidad (1), and holds
            ' that product's monthly sales.
            Dt.Columns.Add("Ventas")

            Cantidad = 0

            For Each Rw In Dt.Rows
                Producto = Rw.Item(0)
                Instruccion = "SELECT SUM(Cantidad) FROM INGRESOS"
                Instruccion &= " WHERE  MONTH(Fecha) =  " & Month(Fecha_Buscar) & " AND YEAR(Fecha) =  " & Year(Fecha_Buscar)
                Instruccion &= " AND Estado <> 'Anulada' AND Producto='" & Replace(Producto, "'", "''") & "'"

                ' Buscar cuales son las ventas por cada producto
                If Fun_Consulta_Fecha("Registros", Fecha_Buscar).Rows(0).Item(0).ToString <> "" Then
                    Rw.Item(2) = Fun_Consulta_Fecha("Registros", Fecha_Buscar).Rows(0).Item(0).ToString
                    ' Per-unit use times units sold, e.g. 2 per product × 30 sold adds 60 to this
                    ' supply's quantity.
                    Cantidad += Rw.Item(1) * Rw.Item(2)
                Else
                    Rw.Item(2) = 0
                End If

            Next
            Row.Cells("Cantidad").Value = Cantidad

            ' Case-insensitive under Option Compare Text, so "arroz" also matches; any other
            ' supply keeps factor 1.
            Select Case Insumo
                Case "Pollo Pechuga"
                    Row.Cells("Variacion").Value = 1.55
                Case "Arroz"
                    Row.Cells("Variacion").Value = 0.52
                Case Else
                    Row.Cells("Variacion").Value = 1
            End Select

            ' E.g. Cantidad 60, Variacion 1.55, Costo 1000 gives a Total of 93,000 and Unidades of
            ' 93.
            Row.Cells("Total").Value = (Cantidad * Row.Cells("Variacion").Value) * Row.Cells("Costo").Value
            Row.Cells("Unidades").Value = Row.Cells("Variacion").Value * Row.Cells("Cantidad").Value

            ' Total_Egresos is an Integer, so each row's total is rounded to a whole number when
            ' accumulated.
            Total_Egresos += Row.Cells("Total").Value

        Next

        ' Assigning the text fires TextChanged, which reformats it as currency through
        ' Formato_Moneda.
        Me.Txt_Insumos.Text = Total_Egresos

    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        ' Reruns every query with the newly selected month.
        LlenarGrid()
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Keyboard navigation is handed to shared helpers so this form behaves like the others using
    ''' them.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Ingresos_Proyectados.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Ingresos_Proyectados.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Caja.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Caja.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub
    ''' <summary>
    ''' Runs for both total boxes, including when the code sets their text.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Ingresos_Proyectados.TextChanged, Txt_Insumos.TextChanged
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub

End Class
