''' <summary>
''' Plain data holder with no logic of its own: two identifier strings, a date, a time of day, a
''' user string, and Decimal amounts for opening, final and cash balances, income, expenses,
''' difference, transfers, credits and external expenses.
''' </summary>
Public Class Arqueo

    Public Property Business_Id As String
    Public Property Negocio_Id As String
    Public Property Fecha As DateTime
    Public Property Hora As TimeSpan
    Public Property Usuario As String
    Public Property Saldo_Inicial As Decimal
    Public Property Ingresos As Decimal
    Public Property Egresos As Decimal
    Public Property Saldo_Final As Decimal
    Public Property Saldo_Caja As Decimal
    Public Property Diferencia As Decimal
    Public Property Transferencia As Decimal
    Public Property Creditos As Decimal
    Public Property Egresos_Externos As Decimal

End Class
