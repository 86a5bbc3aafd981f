' Shows the expenses of each group of items for the month and year chosen in the two spinners. The
' distinct groups from Rubros fill the Grupos grid, each group's concepts fill the Rubros grid,
' and each concept's Egresos sum for that month is added into the group's Total cell. Every query
' goes through the shared Instruccion variable, which is set just before each loader call. Load
' sets the current month and fills the grid, and Buscar refills it.
Option Compare Text
Public Class FrmEstado_Resultados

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
        Nup_Mes.Value = Date.Now.Month
        Nup_Año.Value = Date.Now.Year
        LlenarGrid()

    End Sub

    Private Sub LlenarGrid()

        Dim Egreso As Integer = 0
        Dim Total_Grupo As Integer = 0
        ' Day 1 only makes the date valid; only its month and year are used in the filter.
        Dim Fecha As Date = New Date(CInt(Nup_Año.Value), CInt(Nup_Mes.Value), 1)
        Dim Grupo As String
        Dim Concepto As String

        ''''''''''CARGA DGV


        'Grid Grupos
        Instruccion = "SELECT Grupo FROM Rubros "
        Instruccion += " GROUP BY Grupo"
        Call Fun_Cargar_Tabla(Grupos, "Registros")
        ' The column is added once, so a refill from Buscar reuses it.
        If Not Grupos.Columns.Contains("Total") Then Grupos.Columns.Add("Total", "Total")
        Grupos.Columns("Total").DefaultCellStyle.Format = "c0"
        Grupos.AutoResizeColumns()

        For Each Registro As DataGridViewRow In Grupos.Rows
            Grupo = Registro.Cells("Grupo").Value & ""

            Instruccion = "SELECT Concepto FROM Rubros "
            Instruccion &= "WHERE Grupo = '" & Replace(Grupo, "'", "''") & "' "
            Call Fun_Cargar_Tabla(Rubros, "Registros")


            'Total de egresos por rubro
            For Each Registro2 As DataGridViewRow In Rubros.Rows
                Concepto = CStr(Registro2.Cells("Concepto").Value)
                Instruccion = "SELECT SUM(Total) as Total FROM Egresos "
                Instruccion &= " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
                Instruccion &= "AND Concepto = '" & Replace(Concepto, "'", "''") & "' "
                ' A concept with no expenses that month gives a NULL sum, which reads as an empty
                ' string and is skipped; the query runs again on the next line to read the value.
                If Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString <> "" Then
                    ' The sum is converted to Integer, so any fraction is rounded away before it
                    ' is added.
                    Egreso = Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString
                    Total_Grupo += Egreso
                End If
            Next
            Registro.Cells("Total").Value = Total_Grupo
            ' Reset for each group, else each total would carry the previous ones: groups of 150
            ' and 40 would show 150 and 190.
            Total_Grupo = 0
        Next

    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        LlenarGrid()
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Call Fun_Boton_Enter(sender, e, Nothing)

    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Caja.KeyDown
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_Caja.Leave
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub

End Class
