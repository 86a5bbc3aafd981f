Option Compare Text

Partial Class FrmConfiguracion_Desarrollo
    Inherits DpiFormBaseOptimized

    Private LblTema As Label
    Private WithEvents CmbTema As ComboBox
    Private LblFuncionesWeb As Label
    Private WithEvents ChkFuncionesWeb As CheckBox
    Private WithEvents BtnGuardar As Button
    Private WithEvents BtnCancelar As Button
    Private WithEvents BtnProductosV15 As Button
    Private LblEntorno As Label
    Private WithEvents CmbModoPrograma As ComboBox
    Private WithEvents BtnAgregarModo As Button
    Private LblModoPrograma As Label

    Private Sub InitializeComponent()
        ' Configuración del formulario
        Me.Text = "Configuración de Desarrollo"
        Me.Size = New Size(580, 360)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.BackColor = Color.White
        Me.Padding = New Padding(20)

        ' Label de entorno (dinámico)
        LblEntorno = New Label()
        LblEntorno.Text = $"Entorno: {API_MODE}"
        LblEntorno.Location = New Point(24, 24)
        LblEntorno.Size = New Size(300, 30)
        LblEntorno.Font = New Font("Segoe UI", 10.5F, FontStyle.Bold)
        LblEntorno.ForeColor = If(API_MODE = "Development", Color.Orange, Color.Green)
        Me.Controls.Add(LblEntorno)

        ' Label del Modo del Programa
        LblModoPrograma = New Label()
        LblModoPrograma.Text = "Modo del Programa:"
        LblModoPrograma.Location = New Point(24, 68)
        LblModoPrograma.Size = New Size(160, 28)
        LblModoPrograma.Font = New Font("Segoe UI", 10.0F)
        Me.Controls.Add(LblModoPrograma)

        ' ComboBox del Modo del Programa
        CmbModoPrograma = New ComboBox()
        CmbModoPrograma.Location = New Point(200, 66)
        CmbModoPrograma.Size = New Size(260, 28)
        CmbModoPrograma.DropDownStyle = ComboBoxStyle.DropDownList
        CmbModoPrograma.Font = New Font("Segoe UI", 10.0F)
        CmbModoPrograma.Items.AddRange(New String() {"Restaurante", "Almacén", "Droguería", "Tienda", "Discoteca", "Empresa", "Joyería"})
        Me.Controls.Add(CmbModoPrograma)

        ' Botón agregar modo
        BtnAgregarModo = New Button()
        BtnAgregarModo.Text = "+"
        BtnAgregarModo.Location = New Point(468, 64)
        BtnAgregarModo.Size = New Size(36, 32)
        BtnAgregarModo.Font = New Font("Segoe UI", 12.0F, FontStyle.Bold)
        BtnAgregarModo.BackColor = Color.FromArgb(0, 120, 215)
        BtnAgregarModo.ForeColor = Color.White
        BtnAgregarModo.FlatStyle = FlatStyle.Flat
        BtnAgregarModo.FlatAppearance.BorderSize = 0
        BtnAgregarModo.Cursor = Cursors.Hand
        Me.Controls.Add(BtnAgregarModo)

        ' Label del Tema
        LblTema = New Label()
        LblTema.Text = "Tema de Color:"
        LblTema.Location = New Point(24, 112)
        LblTema.Size = New Size(150, 28)
        LblTema.Font = New Font("Segoe UI", 10.0F)
        Me.Controls.Add(LblTema)

        ' ComboBox del Tema
        CmbTema = New ComboBox()
        CmbTema.Location = New Point(200, 110)
        CmbTema.Size = New Size(304, 28)
        CmbTema.DropDownStyle = ComboBoxStyle.DropDownList
        CmbTema.Font = New Font("Segoe UI", 10.0F)

        ' Agregar temas usando el CallaviaStyleManager
        CmbTema.Items.AddRange(New String() {
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Azul),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Verde),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Rojo),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Amarillo),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Naranja),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Morado),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Turquesa),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Rosa),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Claro),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Oscuro),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Personalizado)
        })
        Me.Controls.Add(CmbTema)

        ' Label de Funciones Web
        LblFuncionesWeb = New Label()
        LblFuncionesWeb.Text = "Funciones Web Habilitadas:"
        LblFuncionesWeb.Location = New Point(24, 156)
        LblFuncionesWeb.Size = New Size(220, 28)
        LblFuncionesWeb.Font = New Font("Segoe UI", 10.0F)
        Me.Controls.Add(LblFuncionesWeb)

        ' CheckBox de Funciones Web
        ChkFuncionesWeb = New CheckBox()
        ChkFuncionesWeb.Location = New Point(250, 156)
        ChkFuncionesWeb.Size = New Size(24, 24)
        ChkFuncionesWeb.Font = New Font("Segoe UI", 10.0F)
        Me.Controls.Add(ChkFuncionesWeb)

        ' Botón para abrir Productos V1.5 (solo en modo desarrollo)
        BtnProductosV15 = New Button()
        BtnProductosV15.Text = "Abrir Productos V1.5"
        BtnProductosV15.Location = New Point(24, 200)
        BtnProductosV15.Size = New Size(200, 32)
        BtnProductosV15.Font = New Font("Segoe UI", 10.0F)
        BtnProductosV15.BackColor = Color.FromArgb(0, 150, 136)
        BtnProductosV15.ForeColor = Color.White
        BtnProductosV15.FlatStyle = FlatStyle.Flat
        BtnProductosV15.FlatAppearance.BorderSize = 0
        BtnProductosV15.Cursor = Cursors.Hand
        Me.Controls.Add(BtnProductosV15)

        ' Botón Guardar
        BtnGuardar = New Button()
        BtnGuardar.Text = "Guardar"
        BtnGuardar.Location = New Point(340, 260)
        BtnGuardar.Size = New Size(100, 38)
        BtnGuardar.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        BtnGuardar.BackColor = Color.FromArgb(0, 120, 215)
        BtnGuardar.ForeColor = Color.White
        BtnGuardar.FlatStyle = FlatStyle.Flat
        BtnGuardar.FlatAppearance.BorderSize = 0
        Me.Controls.Add(BtnGuardar)

        ' Botón Cancelar
        BtnCancelar = New Button()
        BtnCancelar.Text = "Cancelar"
        BtnCancelar.Location = New Point(450, 260)
        BtnCancelar.Size = New Size(100, 38)
        BtnCancelar.Font = New Font("Segoe UI", 10.0F)
        BtnCancelar.BackColor = Color.Gray
        BtnCancelar.ForeColor = Color.White
        BtnCancelar.FlatStyle = FlatStyle.Flat
        BtnCancelar.FlatAppearance.BorderSize = 0
        Me.Controls.Add(BtnCancelar)
    End Sub

End Class
