' Shows and saves four advanced settings: how many prices are used and three Si/No flags. On load
' the form themes its controls, fills the price combo with 1 to 3 and copies the first row of
' Tabla_Configuracion into the controls. Radio buttons save as soon as they are checked, and then
' the configuration is reloaded. The price combo saves when it loses focus. Each save builds an
' UPDATE in the shared Instruccion string and then calls Fun_Ejecutar_Consulta. Option Compare
' Text makes the "Si" tests and the Select Case on control names ignore case.
Option Compare Text

Public Class FrmConfiguracion_Avanzada

    Private Sub Frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label

        Cmb_Precios.Items.Add("1")
        Cmb_Precios.Items.Add("2")
        Cmb_Precios.Items.Add("3")
        ' The items must exist before this call, so that setting Cmb_Precios.Text to the stored
        ' value matches one of them.
        Llenar_Info()
    End Sub
    Private Sub Llenar_Info()
        ' Only row 0 is read, so the table needs at least one row. A null cell becomes an empty
        ' string through ToString.
        Dim Cantidad_Precios As String = Tabla_Configuracion.Rows(0).Item("Cantidad_Precios").ToString
        Dim Venta_Unica As String = Tabla_Configuracion.Rows(0).Item("Venta_Unica").ToString
        Dim Asignacion_Colectiva As String = Tabla_Configuracion.Rows(0).Item("Asignacion_Colectiva").ToString
        Dim Entrada_Colectiva As String = Tabla_Configuracion.Rows(0).Item("Entrada_Colectiva").ToString

        Cmb_Precios.Text = Cantidad_Precios
        ' Any value other than "Si", including an empty one, checks the "Des" button.
        If Asignacion_Colectiva = "Si" Then
            Rdb_Asignacion_Col_Act.Checked = True
        Else
            Rdb_Asignacion_Col_Des.Checked = True
        End If
        If Entrada_Colectiva = "Si" Then
            Rdb_Entrada_Col_Act.Checked = True
        Else
            Rdb_Entrada_Col_Des.Checked = True
        End If
        If Venta_Unica = "Si" Then
            Rdb_Venta_Uni_Act.Checked = True
        Else
            Rdb_Venta_Uni_Des.Checked = True
        End If

    End Sub
    Private Sub Rdb_Cambio_Opciones(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rdb_Entrada_Col_Des.CheckedChanged, Rdb_Entrada_Col_Act.CheckedChanged, Rdb_Asignacion_Col_Act.CheckedChanged, Rdb_Asignacion_Col_Des.CheckedChanged, Rdb_Venta_Uni_Act.CheckedChanged, Rdb_Venta_Uni_Des.CheckedChanged

        ' Checking buttons in Llenar_Info raises this handler too. It only writes to the database
        ' when Temporal is not "Cargando".
        If Temporal <> "Cargando" Then
            Dim Etiqueta As String = sender.name
            ' Switching a pair raises CheckedChanged on both buttons. This test lets only the
            ' newly checked one write.
            If DirectCast(sender, RadioButton).Checked = True Then
                ' The UPDATE has no WHERE, so it sets the column on every row of Configuracion.
                Instruccion = "UPDATE Configuracion SET "
                Select Case Etiqueta
                    Case "Rdb_Asignacion_Col_Act" : Instruccion += "Asignacion_Colectiva ='Si' "
                    Case "Rdb_Asignacion_Col_Des" : Instruccion += "Asignacion_Colectiva ='No' "
                    Case "Rdb_Entrada_Col_Act" : Instruccion += "Entrada_Colectiva ='Si' "
                    Case "Rdb_Entrada_Col_Des" : Instruccion += "Entrada_Colectiva ='No' "
                    Case "Rdb_Venta_Uni_Act" : Instruccion += "Venta_Unica ='Si' "
                    Case "Rdb_Venta_Uni_Des" : Instruccion += "Venta_Unica ='No' "
                End Select
                Fun_Ejecutar_Consulta("Datos")
                ' The reload keeps Tabla_Configuracion in step with what was just written.
                Funciones.Carga_Configuracion()
            End If
        End If
    End Sub
    Private Sub Cmb_Cantidad_Precios_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_Precios.Leave
        ' Text typed without choosing a list item, such as "4", leaves SelectedIndex at -1. It is
        ' rejected and focus is sent back.
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Selecione una opción valida", MsgBoxStyle.Information, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
            Exit Sub
        End If
        If sender.Text <> "" Then
            ' This is an implicit string-to-Integer conversion. For example, "2" gives the
            ' statement "UPDATE Configuracion SET Cantidad_Precios =2 ".
            Dim Valor_Actual As Integer = Cmb_Precios.Text
            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Cantidad_Precios =" & Valor_Actual & " "
            Fun_Ejecutar_Consulta("Datos")
        End If
    End Sub
    Private Sub Cerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub
    Private Sub Boton_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cmb_Precios.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    ''' <summary>
    ''' Cmb_Precios.Leave is also handled by Cmb_Cantidad_Precios_Leave, so both run when the combo
    ''' loses focus.
    ''' </summary>
    Private Sub Cmb_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cmb_Precios.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub
End Class
