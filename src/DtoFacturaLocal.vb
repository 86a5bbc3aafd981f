''' <summary>
''' Holds one invoice's header, business and customer details, colours, line items and amounts as
''' plain settable properties with defaults. Nothing here computes or checks amounts, so whoever
''' fills it must keep Subtotal, Descuento, Propina, Total and Cambio consistent.
''' </summary>
Public Class FacturaDatos
    Public Property NumeroFactura As String = ""
    Public Property Mesa As String = ""
    ''' <summary>
    ''' Set once when the object is created, as text formatted by the current culture, so it never
    ''' updates and its format varies by machine.
    ''' </summary>
    Public Property Fecha As String = DateTime.Now.ToShortDateString
    Public Property Hora As String = DateTime.Now.ToShortTimeString
    Public Property Estado As String = "Efectivo"
    Public Property MetodoPago As String = ""

    Public Property NombreEmpresa As String = ""
    Public Property Nit As String = ""
    Public Property Telefono As String = ""
    Public Property Ciudad As String = ""
    Public Property Direccion As String = ""
    Public Property LogoImage As Image = Nothing

    Public Property ClienteNombre As String = ""
    Public Property ClienteNit As String = ""
    Public Property ClienteTelefono As String = ""
    Public Property ClienteDireccion As String = ""

    Public Property ColorPrimario As Color = Color.FromArgb(41, 128, 185)
    Public Property ColorSecundario As Color = Color.FromArgb(52, 73, 94)
    Public Property ColorTextoHeader As Color = Color.White

    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can add items directly.
    ''' </summary>
    Public Property Items As New List(Of ItemFactura)

    Public Property Subtotal As Decimal = 0
    Public Property Descuento As Decimal = 0
    Public Property Propina As Decimal = 0
    Public Property Total As Decimal = 0
    Public Property Efectivo As Decimal = 0
    Public Property Cambio As Decimal = 0
    Public Property Credito As Decimal = 0
    Public Property TextoAdicional As String = ""
    Public Property MensajePie As String = "¡Gracias por elegirnos!"

End Class

''' <summary>
''' Total is stored, not derived: two units at 1500 leave Total at 0 unless 3000 is set explicitly.
''' </summary>
Public Class ItemFactura
    Public Property Producto As String = ""
    Public Property Cantidad As Decimal = 0
    Public Property PrecioUnitario As Decimal = 0
    Public Property Total As Decimal = 0
    Public Property EsDescuento As Boolean = False
End Class
