''' <summary>
''' Lists the Arqueo records of one chosen month and year. Loading styles the form, opens the shared
''' Conexion_Data on Data.accdb under Ruta, defaults the month and year pickers to today, and fills
''' the grid. Buscar repeats that query. The SQL is built in the shared Instruccion just before
''' Fun_Cargar_Tabla is called with Dinamico and "Registros". Key and focus events go to shared
''' helpers.
''' </summary>
Public Class FrmConsolidacion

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
        ' The connection is set before Llenar_Grid runs below.
        Conexion_Data = New OleDb.OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;Data Source=" & Ruta & "Data.accdb;Persist Security Info=False;")
        ' The pickers are set before the first fill, so the grid opens on the current month.
        Nup_Mes.Value = Date.Now.Month
        Nup_Año.Value = Date.Now.Year

        Llenar_Grid()
    End Sub
    Private Sub Llenar_Grid()

        ' Only the month and year are read back; day 1 makes it a valid date in every month.
        Dim fecha As Date = New Date(CInt(Nup_Año.Value), CInt(Nup_Mes.Value), 1)
        Instruccion = "SELECT * FROM Arqueo "
        ' The month and year go in as plain integers, so month 3 gives "MONTH(Fecha) = 3".
        Instruccion += " WHERE  MONTH(Fecha) =  " & Month(fecha) & " AND YEAR(Fecha) =  " & Year(fecha)
        Fun_Cargar_Tabla(Dinamico, "Registros")
    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        Llenar_Grid()
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Close()
        Dispose()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Caja.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Caja.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub

End Class
