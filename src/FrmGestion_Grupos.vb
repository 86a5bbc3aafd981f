' Manages product groups: loading styles the controls, offers three printer choices and fills the
' grid from Grupos_Productos. Confirming inserts a group built from the text box and combo, and
' deleting removes the selected row after a prompt. Both actions then reload the grid. Closing
' refills a combo on the inventory configuration form. Instruccion is set right before each helper
' call that runs SQL. With Option Compare Text, string comparisons in this file ignore case.
Option Compare Text
Public Class FrmGestion_Grupos
    '===================================================================================================
    '========================================== Cargar formulario ======================================
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        Cmb_Impresoras.Items.Add("Factura")
        Cmb_Impresoras.Items.Add("Orden")
        Cmb_Impresoras.Items.Add("Orden 2")

        ' Preselecting "Factura" means a new group always carries a printer value, even when the
        ' user never opens the combo.
        Cmb_Impresoras.Text = "Factura"

        ' Grid loading is split out because confirm and delete reuse it to show the table's
        ' current contents.
        Call LlenarGrid()

    End Sub

    '=================================/////_LLENAR_GRID_/////============================================
    Private Sub LlenarGrid()
        Instruccion = "SELECT * FROM Grupos_Productos "
        Fun_Cargar_Tabla(Grupos, "Datos")
        Grupos.AutoResizeColumns()
    End Sub

    '===================================================================================================
    '=================================/////_CONFIRMAR_NUEVO_GRUPO_/////=======================================
    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click

        Dim M_Grupo As String
        Dim M_Impresora As String

        ' Doubling single quotes keeps a name from ending the SQL literal early, so "Cafe's" is
        ' sent as "Cafe''s".
        M_Grupo = Txt_Grupo.Text.Replace("'", "''")
        M_Impresora = Cmb_Impresoras.Text.Replace("'", "''")

        Instruccion = "INSERT INTO Grupos_Productos (Grupo, Impresora)"
        Instruccion = Instruccion & " VALUES ('" & M_Grupo & "','" & M_Impresora & "')"
        Fun_Ejecutar_Consulta("Datos")

        Call LlenarGrid()
        MsgBox("Grupo creado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
    End Sub

    '===================================================================================================
    '========================================== Eliminar Grupo =============================================
    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        If Grupos.CurrentRow Is Nothing Then Exit Sub

        Dim Posicion_Grid As Integer
        ' The index is taken before deleting so the selection can be put back near the same place
        ' once the grid reloads.
        Posicion_Grid = Grupos.CurrentRow.Index

        Fun_Eliminar_Dato(Grupos, "ID", "Grupos_Productos", "ID", "Datos", "¿Esta seguro que desea eliminar el grupo seleccionado?", "No")

        If Respuesta(0) = 1 Then
            Call LlenarGrid()
        End If

        ' Row 0 and any index past the end are skipped. For example, after deleting the last of
        ' five rows, index 4 fails if the grid now has four rows.
        If Posicion_Grid > 0 AndAlso Posicion_Grid < Grupos.Rows.Count Then
            Grupos.Rows(Posicion_Grid).Cells("ID").Selected = True
        End If
    End Sub

    '========================================== Boton Salir  ===================================================
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Dispose()

        ' Cmb_Insumo is refilled with the group names so that groups added or removed here appear
        ' on that form.
        Instruccion = "SELECT Grupo FROM Grupos_Productos"
        Fun_Cargar_Combo_Box(FrmConfiguracion_Inventario.Cmb_Insumo, "Datos", "Grupo")
    End Sub

    '================================/////_Boton_Enter_/////=================================================
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Grupo.KeyPress
        ' Key handling for the text box and the combo is passed to shared helpers, so behaviour
        ' matches other forms.
        Call Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    '===================================================================================================
    '================================/////_Funciones_de_Teclas_de_Direccion_/////=========================
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Grupo.KeyDown
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    '===================================================================================================
    '===============================/////_BOTON_ENTER_COMBO_/////========================
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Impresoras.KeyDown
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Impresoras.Leave
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub
End Class
