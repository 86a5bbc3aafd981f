Partial Class FrmAjustePrecios
    Inherits System.Windows.Forms.Form

    Private Cmb_Precio As ComboBox
    Private Rdb_Aumentar As RadioButton
    Private Rdb_Rebajar As RadioButton
    Private Txt_Monto As TextBox
    Private Btn_Aceptar As Button
    Private Btn_Cancelar As Button
    Private Lbl_Titulo As Label
    Private Lbl_Precio As Label
    Private Lbl_Accion As Label
    Private Lbl_Monto As Label
    Private Lbl_Ayuda As Label
End Class
