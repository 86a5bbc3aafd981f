' Plain data for one ordered line under an EgresoId: concept, quantity, unit value and a stored
' Subtotal that nothing here recomputes.
Option Strict On
Public Class EgresoItem
    Public Property Id As Integer
    Public Property EgresoId As Integer
    Public Property Orden As Integer
    Public Property Concepto As String = String.Empty
    Public Property Cantidad As Decimal
    Public Property ValorUnitario As Decimal
    Public Property Subtotal As Decimal
    Public Property FechaRegistro As DateTime
    Public Property UsuarioId As Integer?
End Class
