' Exports the product list from the database to an Excel workbook in a folder the user picks. Load
' applies the shared colours and offers the single report type. Examinar fills the folder box, and
' Crear reads that box. Crear queries through the shared Instruccion, Adaptador_Sistema and
' Conexion_Datos variables, then writes the rows to a hidden Excel instance, saves the file and
' releases the COM objects. Key handling for the combo is passed to shared helper routines.
Option Compare Text
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Public Class FrmInformes

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Crear.ForeColor = Color_Label
        Crear.BackColor = Color_Form
        Examinar.ForeColor = Color_Label
        Examinar.BackColor = Color_Form
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        ' Only this report type is offered; Crear ignores any other text.
        Cmb_Tipo.Items.Add("Productos")
    End Sub

    Private Sub Examinar_Click(sender As Object, e As EventArgs) Handles Examinar.Click
        ' Cancelling the dialog leaves the folder text as it was.
        Dim direccion = New FolderBrowserDialog
        Dim ruta As String
        If direccion.ShowDialog = Windows.Forms.DialogResult.OK Then
            ruta = direccion.SelectedPath
            Txt_Ruta_Carpeta.Text = ruta
        End If
    End Sub

    ''' <summary>
    ''' The query runs before the folder is checked, so an empty folder still costs one database
    ''' read before the error message.
    ''' </summary>
    Private Sub Crear_Click(sender As Object, e As EventArgs) Handles Crear.Click
        Dim Tabla_Informe As New DataTable
        ' Option Compare Text makes this case-insensitive, so typing "productos" also matches.
        ' Empty or other text ends the click silently.
        If Cmb_Tipo.Text = "Productos" Then
            Instruccion = "SELECT Producto, Precio, Costo FROM Productos"
            Adaptador_Sistema = New OleDbDataAdapter(Instruccion, Conexion_Datos)
            Adaptador_Sistema.Fill(Tabla_Informe)
            If Txt_Ruta_Carpeta.Text <> "" Then
                If Tabla_Informe.Rows.Count > 0 Then
                    Dim oExcel As Excel.Application
                    Dim oBook As Excel.Workbook = Nothing
                    Dim oSheet As Excel.Worksheet = Nothing

                    oExcel = New Excel.Application
                    ' The file name is fixed. With DisplayAlerts off, SaveAs replaces an existing
                    ' report without asking.
                    Dim Ruta As String = Txt_Ruta_Carpeta.Text & "\Informe Productos.xlsx"
                    ProgressBar1.Value = 0
                    Try
                        oExcel.Visible = False
                        oExcel.EnableEvents = False
                        oExcel.DisplayAlerts = False

                        oBook = oExcel.Workbooks.Add
                        oSheet = CType(oBook.ActiveSheet, Excel.Worksheet)

                        oSheet.Cells(1, 1) = "Producto"
                        oSheet.Cells(1, 2) = "Precio"
                        oSheet.Cells(1, 3) = "Costo"
                        ' Maximum equals the row count, so one Increment per row fills the bar
                        ' exactly.
                        ProgressBar1.Maximum = Tabla_Informe.Rows.Count
                        Dim I As Integer = 0
                        For Each row As DataRow In Tabla_Informe.Rows
                            oSheet.Cells(I + 2, 1) = row(0)
                            oSheet.Cells(I + 2, 2) = row(1)
                            oSheet.Cells(I + 2, 3) = row(2)
                            I = I + 1
                            ProgressBar1.Increment(1)
                        Next

                        oSheet.Rows(1).Font.Bold = 1      '1 = True
                        oSheet.Rows(1).HorizontalAlignment = 3 'Alineaciones de Excel VBA 1 General, 2 Izquierda, 3 Centro y 4 Derecha
                        oSheet.Columns.AutoFit()

                        oBook.SaveAs(Ruta)

                        ' The success message is reached only if SaveAs did not throw.
                        Tabla_Informe.Clear()
                        MsgBox("Informe de productos creado con exito", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Nombre_Empresa)

                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error al exportar a Excel")
                    Finally
                        ' Runs after success or error. Quit and then releasing each COM reference
                        ' lets the Excel process end. The sheet and book are checked for Nothing
                        ' because an exception can come before they are assigned.
                        oExcel.Quit()
                        If oSheet IsNot Nothing AndAlso Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet)
                        If oBook IsNot Nothing AndAlso Marshal.IsComObject(oBook) Then Marshal.ReleaseComObject(oBook)
                        If Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)
                        oSheet = Nothing
                        oBook = Nothing
                        oExcel = Nothing
                    End Try
                Else
                    MsgBox("No hay informacion para generar el informe", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Nombre_Empresa)
                    Exit Sub
                End If

            Else
                MsgBox("Falta informacion para la creacion del informe", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Nombre_Empresa)
            End If
        End If

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only if attached to an event at run time.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs)
        Call Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs)
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    ''' <summary>
    ''' The combo's KeyDown is passed to the shared Enter handler.
    ''' </summary>
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Tipo.KeyDown
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    ''' <summary>
    ''' Leaving the combo calls the shared handler with an empty string argument.
    ''' </summary>
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub

End Class
