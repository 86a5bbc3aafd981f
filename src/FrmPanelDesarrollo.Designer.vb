Partial Class FrmPanelDesarrollo
    Inherits System.Windows.Forms.Form

    ' === DECLARACIÓN DE CONTROLES ===
    Private WithEvents btnAnalizar As System.Windows.Forms.Button
    Private WithEvents btnCerrar As System.Windows.Forms.Button
    Private WithEvents lstFormularios As System.Windows.Forms.ListBox
    Private lblTitulo As System.Windows.Forms.Label
    Private lblFormularios As System.Windows.Forms.Label
    Private lblModulos As System.Windows.Forms.Label
    Private lblEstado As System.Windows.Forms.Label
    Private lblPanelTitulo As System.Windows.Forms.Label
    Private lblFormularioSeleccionado As System.Windows.Forms.Label
    Private lblEstadoFormulario As System.Windows.Forms.Label
    Private lblModulosAplicados As System.Windows.Forms.Label
    Private lblModulosDisponibles As System.Windows.Forms.Label
    Private lblProgreso As System.Windows.Forms.Label
    Private lblUltimaActualizacion As System.Windows.Forms.Label
    Private lblCategoria As System.Windows.Forms.Label
    Private lblDescripcion As System.Windows.Forms.Label
    Private lblMetricasTitulo As System.Windows.Forms.Label
    Private lblOptimizacionPromedio As System.Windows.Forms.Label
    Private lblFormulariosOptimizados As System.Windows.Forms.Label
    Private lblModulosTotales As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Private lblMejoraPerformance As System.Windows.Forms.Label

    ' === INICIALIZACIÓN DE COMPONENTES ===
    Private Sub InitializeComponent()
        ' PANEL IZQUIERDO
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.lblFormularios = New System.Windows.Forms.Label()
        Me.lstFormularios = New System.Windows.Forms.ListBox()
        Me.lblModulos = New System.Windows.Forms.Label()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.btnAnalizar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()

        ' CONTROLES DEL PANEL DERECHO
        Me.lblPanelTitulo = New System.Windows.Forms.Label()
        Me.lblFormularioSeleccionado = New System.Windows.Forms.Label()
        Me.lblEstadoFormulario = New System.Windows.Forms.Label()
        Me.lblModulosAplicados = New System.Windows.Forms.Label()
        Me.lblModulosDisponibles = New System.Windows.Forms.Label()
        Me.lblProgreso = New System.Windows.Forms.Label()
        Me.lblUltimaActualizacion = New System.Windows.Forms.Label()
        Me.lblCategoria = New System.Windows.Forms.Label()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.lblMetricasTitulo = New System.Windows.Forms.Label()
        Me.lblOptimizacionPromedio = New System.Windows.Forms.Label()
        Me.lblFormulariosOptimizados = New System.Windows.Forms.Label()
        Me.lblModulosTotales = New System.Windows.Forms.Label()
        Me.lblMejoraPerformance = New System.Windows.Forms.Label()

        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitulo
        '
        Me.lblTitulo.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.Location = New System.Drawing.Point(300, 9)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(560, 30)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "🎛️ PANEL DE DESARROLLO"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFormularios
        '
        Me.lblFormularios.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblFormularios.Location = New System.Drawing.Point(20, 70)
        Me.lblFormularios.Name = "lblFormularios"
        Me.lblFormularios.Size = New System.Drawing.Size(298, 25)
        Me.lblFormularios.TabIndex = 1
        Me.lblFormularios.Text = "📁 Formularios del Proyecto:"
        '
        'lstFormularios
        '
        Me.lstFormularios.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.lstFormularios.ItemHeight = 22
        Me.lstFormularios.Location = New System.Drawing.Point(20, 98)
        Me.lstFormularios.Name = "lstFormularios"
        Me.lstFormularios.Size = New System.Drawing.Size(560, 620)
        Me.lstFormularios.TabIndex = 2
        '
        'lblModulos
        '
        Me.lblModulos.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblModulos.Location = New System.Drawing.Point(3, 61)
        Me.lblModulos.Name = "lblModulos"
        Me.lblModulos.Size = New System.Drawing.Size(320, 28)
        Me.lblModulos.TabIndex = 3
        Me.lblModulos.Text = "📋 Módulos Creados:"
        '
        'lblEstado
        '
        Me.lblEstado.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblEstado.Location = New System.Drawing.Point(3, 94)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(281, 28)
        Me.lblEstado.TabIndex = 4
        Me.lblEstado.Text = "⚡ Estado de Optimización:"
        '
        'btnAnalizar
        '
        Me.btnAnalizar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAnalizar.Location = New System.Drawing.Point(24, 726)
        Me.btnAnalizar.Name = "btnAnalizar"
        Me.btnAnalizar.Size = New System.Drawing.Size(200, 35)
        Me.btnAnalizar.TabIndex = 5
        Me.btnAnalizar.Text = "🔍 Analizar Formulario Seleccionado"
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCerrar.Location = New System.Drawing.Point(1004, 726)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(100, 35)
        Me.btnCerrar.TabIndex = 6
        Me.btnCerrar.Text = "❌ Cerrar"
        '
        'lblPanelTitulo
        '
        Me.lblPanelTitulo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblPanelTitulo.Location = New System.Drawing.Point(12, 19)
        Me.lblPanelTitulo.Name = "lblPanelTitulo"
        Me.lblPanelTitulo.Size = New System.Drawing.Size(509, 30)
        Me.lblPanelTitulo.TabIndex = 7
        Me.lblPanelTitulo.Text = "🔍 INFORMACIÓN DEL FORMULARIO"
        Me.lblPanelTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFormularioSeleccionado
        '
        Me.lblFormularioSeleccionado.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblFormularioSeleccionado.Location = New System.Drawing.Point(2, 127)
        Me.lblFormularioSeleccionado.Name = "lblFormularioSeleccionado"
        Me.lblFormularioSeleccionado.Size = New System.Drawing.Size(400, 25)
        Me.lblFormularioSeleccionado.TabIndex = 8
        Me.lblFormularioSeleccionado.Text = "📁 Formulario: Ninguno seleccionado"
        '
        'lblEstadoFormulario
        '
        Me.lblEstadoFormulario.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblEstadoFormulario.Location = New System.Drawing.Point(2, 157)
        Me.lblEstadoFormulario.Name = "lblEstadoFormulario"
        Me.lblEstadoFormulario.Size = New System.Drawing.Size(400, 20)
        Me.lblEstadoFormulario.TabIndex = 9
        Me.lblEstadoFormulario.Text = "📊 Estado: Sin datos"
        '
        'lblModulosAplicados
        '
        Me.lblModulosAplicados.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblModulosAplicados.Location = New System.Drawing.Point(2, 182)
        Me.lblModulosAplicados.Name = "lblModulosAplicados"
        Me.lblModulosAplicados.Size = New System.Drawing.Size(400, 20)
        Me.lblModulosAplicados.TabIndex = 10
        Me.lblModulosAplicados.Text = "✅ Módulos aplicados: 0/12"
        '
        'lblModulosDisponibles
        '
        Me.lblModulosDisponibles.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblModulosDisponibles.Location = New System.Drawing.Point(2, 207)
        Me.lblModulosDisponibles.Name = "lblModulosDisponibles"
        Me.lblModulosDisponibles.Size = New System.Drawing.Size(400, 20)
        Me.lblModulosDisponibles.TabIndex = 11
        Me.lblModulosDisponibles.Text = "⏳ Módulos disponibles: 4"
        '
        'lblProgreso
        '
        Me.lblProgreso.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblProgreso.Location = New System.Drawing.Point(2, 232)
        Me.lblProgreso.Name = "lblProgreso"
        Me.lblProgreso.Size = New System.Drawing.Size(400, 20)
        Me.lblProgreso.TabIndex = 12
        Me.lblProgreso.Text = "📈 Progreso: [░░░░░░░░░░] 0%"
        '
        'lblUltimaActualizacion
        '
        Me.lblUltimaActualizacion.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblUltimaActualizacion.Location = New System.Drawing.Point(2, 257)
        Me.lblUltimaActualizacion.Name = "lblUltimaActualizacion"
        Me.lblUltimaActualizacion.Size = New System.Drawing.Size(400, 20)
        Me.lblUltimaActualizacion.TabIndex = 13
        Me.lblUltimaActualizacion.Text = "📅 Última actualización: N/A"
        '
        'lblCategoria
        '
        Me.lblCategoria.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblCategoria.Location = New System.Drawing.Point(2, 282)
        Me.lblCategoria.Name = "lblCategoria"
        Me.lblCategoria.Size = New System.Drawing.Size(400, 20)
        Me.lblCategoria.TabIndex = 14
        Me.lblCategoria.Text = "🔧 Categoría: N/A"
        '
        'lblDescripcion
        '
        Me.lblDescripcion.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblDescripcion.Location = New System.Drawing.Point(2, 307)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(400, 67)
        Me.lblDescripcion.TabIndex = 15
        Me.lblDescripcion.Text = "📝 Descripción: Selecciona un formulario para ver información detallada"
        '
        'lblMetricasTitulo
        '
        Me.lblMetricasTitulo.Font = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblMetricasTitulo.Location = New System.Drawing.Point(12, 12)
        Me.lblMetricasTitulo.Name = "lblMetricasTitulo"
        Me.lblMetricasTitulo.Size = New System.Drawing.Size(400, 25)
        Me.lblMetricasTitulo.TabIndex = 16
        Me.lblMetricasTitulo.Text = "📊 MÉTRICAS DEL PROYECTO"
        '
        'lblOptimizacionPromedio
        '
        Me.lblOptimizacionPromedio.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblOptimizacionPromedio.Location = New System.Drawing.Point(12, 42)
        Me.lblOptimizacionPromedio.Name = "lblOptimizacionPromedio"
        Me.lblOptimizacionPromedio.Size = New System.Drawing.Size(400, 20)
        Me.lblOptimizacionPromedio.TabIndex = 17
        Me.lblOptimizacionPromedio.Text = "🎯 Optimización promedio: 4.6%"
        '
        'lblFormulariosOptimizados
        '
        Me.lblFormulariosOptimizados.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblFormulariosOptimizados.Location = New System.Drawing.Point(12, 67)
        Me.lblFormulariosOptimizados.Name = "lblFormulariosOptimizados"
        Me.lblFormulariosOptimizados.Size = New System.Drawing.Size(400, 20)
        Me.lblFormulariosOptimizados.TabIndex = 18
        Me.lblFormulariosOptimizados.Text = "📁 Formularios optimizados: 1/15"
        '
        'lblModulosTotales
        '
        Me.lblModulosTotales.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblModulosTotales.Location = New System.Drawing.Point(12, 92)
        Me.lblModulosTotales.Name = "lblModulosTotales"
        Me.lblModulosTotales.Size = New System.Drawing.Size(400, 20)
        Me.lblModulosTotales.TabIndex = 19
        Me.lblModulosTotales.Text = "🔧 Módulos disponibles: 12"
        '
        'lblMejoraPerformance
        '
        Me.lblMejoraPerformance.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.lblMejoraPerformance.Location = New System.Drawing.Point(12, 117)
        Me.lblMejoraPerformance.Name = "lblMejoraPerformance"
        Me.lblMejoraPerformance.Size = New System.Drawing.Size(400, 20)
        Me.lblMejoraPerformance.TabIndex = 20
        Me.lblMejoraPerformance.Text = "⚡ Mejora de performance: 85%"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblMetricasTitulo)
        Me.Panel1.Controls.Add(Me.lblMejoraPerformance)
        Me.Panel1.Controls.Add(Me.lblModulosTotales)
        Me.Panel1.Controls.Add(Me.lblFormulariosOptimizados)
        Me.Panel1.Controls.Add(Me.lblOptimizacionPromedio)
        Me.Panel1.Location = New System.Drawing.Point(586, 563)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(518, 155)
        Me.Panel1.TabIndex = 21
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lblModulos)
        Me.Panel2.Controls.Add(Me.lblDescripcion)
        Me.Panel2.Controls.Add(Me.lblCategoria)
        Me.Panel2.Controls.Add(Me.lblUltimaActualizacion)
        Me.Panel2.Controls.Add(Me.lblProgreso)
        Me.Panel2.Controls.Add(Me.lblModulosDisponibles)
        Me.Panel2.Controls.Add(Me.lblEstado)
        Me.Panel2.Controls.Add(Me.lblPanelTitulo)
        Me.Panel2.Controls.Add(Me.lblModulosAplicados)
        Me.Panel2.Controls.Add(Me.lblEstadoFormulario)
        Me.Panel2.Controls.Add(Me.lblFormularioSeleccionado)
        Me.Panel2.Location = New System.Drawing.Point(586, 98)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(518, 440)
        Me.Panel2.TabIndex = 22
        '
        'FrmPanelDesarrollo
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1116, 776)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblTitulo)
        Me.Controls.Add(Me.lblFormularios)
        Me.Controls.Add(Me.lstFormularios)
        Me.Controls.Add(Me.btnAnalizar)
        Me.Controls.Add(Me.btnCerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPanelDesarrollo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Panel de Desarrollo - Callavia Universe"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
