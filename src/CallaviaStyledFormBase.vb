Imports System.Windows.Forms

''' <summary>
''' Formulario base para aplicar estilos modernos heredando de DpiFormBaseOptimized (soporta DPI).
''' Uso: Public Class MiForm : Inherits Callavia.CallaviaStyledFormBase
''' </summary>
Partial Public MustInherit Class CallaviaStyledFormBase
    Inherits DpiFormBaseOptimized

    Public Sub New()
        ' Runs before any derived constructor body, so every subclass starts with theme styles
        ' already enabled.
        MyBase.New()
        ' Activar estilos por defecto
        Me.EnableThemeStyles(Nothing)
    End Sub
End Class
