Partial Class FrmVentas
    Inherits Callavia.DpiFormBaseOptimized

End Class
