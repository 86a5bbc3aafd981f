<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmUsuariosV15
    Inherits FrmBaseListadoVisual

    'Descartar regiones reemplazadas por el diseñador de formularios.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el diseñador de formularios
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de formularios de Windows necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de formularios de Windows.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FrmUsuariosV15
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmUsuariosV15"
        Me.ResumeLayout(False)

    End Sub

End Class
