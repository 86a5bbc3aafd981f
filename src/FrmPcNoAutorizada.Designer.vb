Partial Class FrmPcNoAutorizada
    Inherits Form

    Private lblInfo As Label

End Class
