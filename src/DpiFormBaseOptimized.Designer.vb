Partial Class DpiFormBaseOptimized
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Protected Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' DpiFormBaseOptimized
        ' 
        ClientSize = New Size(278, 244)
        Name = "DpiFormBaseOptimized"
        ResumeLayout(False)
    End Sub

End Class
