' Builds a daily reconciliation screen that compares recorded orders against registered income for
' the date picked in Dtp_Fecha_Registros. LlenarGrid fills three grids and the total boxes
' whenever the form loads or the date changes. Filtrar then pairs matching rows between the
' Registros and Ordenes grids, leaving only the unmatched ones visible. Option Compare Text makes
' the string comparisons here case-insensitive, including product names.
Option Compare Text

Imports System.ComponentModel

Public Class FrmControl_Registros

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Row heights and colors are set before loading so the grids get the shared look before
        ' data arrives.
        Fun_Alto_Filas(Ordenes)
        Fun_Alto_Filas(Registros)
        Fun_Alto_Filas(Inconsistencias)
        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Filtrar.ForeColor = Color_Label
        Filtrar.BackColor = Color_Form
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        LlenarGrid()

    End Sub

    Private Sub LlenarGrid()

        ' Turning the picker value into a short date string and back removes the time part, so the
        ' query compares against midnight of the chosen day.
        Dim Fecha_Consulta As Date = Dtp_Fecha_Registros.Value.ToShortDateString

        ' Clearing every source first stops old columns from lingering when a query brings back a
        ' different shape.
        Ordenes.DataSource = Nothing
        Registros.DataSource = Nothing
        Inconsistencias.DataSource = Nothing

        ' Fun_Consulta_Fecha reads the shared Instruccion text, so each query must be assigned
        ' just before its call and binds @FechaInicio to Fecha_Consulta.
        Instruccion = "SELECT Id_Comanda as ID, Hora_Realizacion, Producto, Total, Estado, Id_Factura, Usuario, Tipo, Mesa "
        Instruccion += " FROM Control_Pedidos"
        Instruccion += " WHERE  Fecha = @FechaInicio "
        Ordenes.DataSource = Fun_Consulta_Fecha("Registros", Fecha_Consulta)
        Ordenes.Columns("Hora_Realizacion").DefaultCellStyle.Format = "hh:mm tt"
        Ordenes.Columns("Total").DefaultCellStyle.Format = "c0"
        Ordenes.Columns("ID").Width = "40"
        Ordenes.Columns("Producto").Width = "120"

        ' Rows with the same ID, product, state and hour are summed into one line, so a product
        ' entered several times on one invoice can match a single order total.
        Instruccion = "SELECT ID, Hora, Producto, SUM(Cantidad) as Cantidad, SUM(Total) as Total, Estado FROM Ingresos "
        Instruccion += " WHERE  Fecha = @FechaInicio AND Estado <> 'Anulada' "
        Instruccion += " GROUP BY ID, Producto, Estado, Hora"
        Registros.DataSource = Fun_Consulta_Fecha("Registros", Fecha_Consulta)
        Registros.Sort(Registros.Columns("ID"), ListSortDirection.Ascending)
        Registros.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
        Registros.Columns("Total").DefaultCellStyle.Format = "c0"

        Instruccion = "SELECT Id_Comanda as ID, Hora_Realizacion, Producto, Total, Tipo "
        Instruccion += " FROM Control_Pedidos"
        Instruccion += " WHERE  Fecha = @FechaInicio AND Estado= 'Impresa'"
        Inconsistencias.DataSource = Fun_Consulta_Fecha("Registros", Fecha_Consulta)
        Inconsistencias.Columns("Hora_Realizacion").DefaultCellStyle.Format = "hh:mm tt"
        Inconsistencias.Columns("Total").DefaultCellStyle.Format = "c0"
        Inconsistencias.Columns("ID").Width = "40"
        Inconsistencias.Columns("Producto").Width = "120"

        Instruccion = "SELECT SUM(Total) FROM Control_Pedidos "
        Instruccion += " WHERE  Fecha = @FechaInicio "
        ' SUM gives NULL when no row matches, which becomes an empty string here and is replaced
        ' by "0" so the Integer conversion below does not fail.
        Txt_Total_Ordenes.Text = Fun_Consulta_Fecha("Registros", Fecha_Consulta).Rows(0).Item(0).ToString
        If Txt_Total_Ordenes.Text = "" Then
            Txt_Total_Ordenes.Text = "0"
        End If
        Dim Total_Ordenes As Integer = Txt_Total_Ordenes.Text

        Instruccion = "SELECT SUM(Total) FROM Control_Pedidos "
        Instruccion += " WHERE  Fecha = @FechaInicio AND Estado = 'Impresa'"
        Txt_Total_Impresas.Text = Fun_Consulta_Fecha("Registros", Fecha_Consulta).Rows(0).Item(0).ToString
        If Txt_Total_Impresas.Text = "" Then
            Txt_Total_Impresas.Text = "0"
        End If

        Instruccion = "SELECT SUM(Total) FROM Ingresos "
        Instruccion += " WHERE  Fecha = @FechaInicio AND Estado <> 'Anulada'    "
        Txt_Total_Registros.Text = Fun_Consulta_Fecha("Registros", Fecha_Consulta).Rows(0).Item(0).ToString
        If Txt_Total_Registros.Text = "" Then
            Txt_Total_Registros.Text = "0"
        End If
        Dim Total_Registros As Integer = Txt_Total_Registros.Text

        ' A positive value means more was registered than ordered; for example, 50000 registered
        ' and 45000 ordered gives 5000.
        Txt_Diferencia.Text = Total_Registros - Total_Ordenes

    End Sub

    Private Sub Dtp_Fecha_ValueChanged(sender As Object, e As EventArgs) Handles Dtp_Fecha_Registros.ValueChanged
        LlenarGrid()
    End Sub


    Private Sub Filtrar_Click(sender As Object, e As EventArgs) Handles Filtrar.Click

        Dim Num_1 As String
        Dim Num_2 As String
        Dim Prod_1 As String
        Dim Prod_2 As String
        Dim Total_1 As Integer
        Dim Total_2 As Integer

        ' The loop walks backward so removing the current row does not shift the rows that are
        ' still waiting to be checked.
        For i As Integer = Registros.Rows.Count - 1 To 0 Step -1
            Dim Fila As DataGridViewRow = Registros.Rows(i)
            For Each Fila_2 As DataGridViewRow In Ordenes.Rows
                Num_1 = Fila.Cells("ID").Value
                Num_2 = Fila_2.Cells("ID_Factura").Value
                Prod_1 = Fila.Cells("Producto").Value
                Prod_2 = Fila_2.Cells("Producto").Value
                Total_1 = Fila.Cells("Total").Value
                Total_2 = Fila_2.Cells("Total").Value
                ' A record matches an order only when the invoice number, total and product all
                ' agree; totals are compared as Integers.
                If Num_1 = Num_2 And Total_1 = Total_2 And Prod_1 = Prod_2 Then
                    Registros.Rows.Remove(Fila)
                    Ordenes.Rows.Remove(Fila_2)
                    ' Leaving right after the removal pairs each record with at most one order and
                    ' stops the For Each over Ordenes from continuing after that collection has
                    ' changed.
                    Exit For
                End If

            Next
        Next
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Total_Ordenes.KeyPress, Dtp_Fecha_Registros.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Total_Ordenes.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Caja.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Caja.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub
    ''' <summary>
    ''' All four total boxes go through the shared currency formatter each time their text changes.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Total_Ordenes.TextChanged, Txt_Total_Impresas.TextChanged, Txt_Total_Registros.TextChanged, Txt_Diferencia.TextChanged
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub
End Class
