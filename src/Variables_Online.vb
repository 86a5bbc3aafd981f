''' <summary>
''' Types declared inside a Module are promoted to the enclosing namespace, so callers can refer to
''' them as Callavia.Ordenes_Online without the module name.
''' </summary>
Module Variables_Online
''' <summary>
''' Every property is a String that starts as "", so a new instance reads "" rather than Nothing for
''' any field. Quantity, price and total are stored as text, and nothing here parses or checks them.
''' </summary>
Public Class Ordenes_Online
    Public Property Om_ID As String = ""
    Public Property Om_Producto As String = ""
    Public Property Om_Cantidad As String = ""
    Public Property Om_Precio As String = ""
    Public Property Om_Total As String = ""
    Public Property Om_Mesa As String = ""
    Public Property Om_Direccion As String = ""
    Public Property Om_Nota_Orden As String = ""
End Class
''' <summary>
''' Holds one text value. A property declared without an access modifier is Public in VB, so this is
''' as reachable as the Public ones.
''' </summary>
Public Class Cl_Numero_Ordenes
    Property No_ID As String = ""
End Class

''' <summary>
''' Every field, including the birth date, is plain text defaulting to "", so no date or phone
''' format is enforced.
''' </summary>
Public Class Cliente_Online
    Public Property Cn_ID As String = ""
    Public Property Cn_Nombre As String = ""
    Public Property Cn_Telefono As String = ""
    Public Property Cn_Direccion As String = ""
    Public Property Cn_Anexo As String = ""
    Public Property Cn_Correo As String = ""
    Public Property Cn_Fecha_Nacimiento As String = ""

End Class
Public Class Cl_Numero_Clientes
    Property No_ID_Cliente As String = ""
End Class
''' <summary>
''' Balances, income, expenses and difference are text, so arithmetic needs a conversion first.
''' Nothing here keeps Vo_Saldo consistent with the other amounts.
''' </summary>
Public Class Arqueo_Online
    Public Property Vo_ID As String = ""
    Public Property Vo_Fecha As String = ""
    Public Property Vo_Saldo_Inicial As String = ""
    Public Property Vo_Ingresos As String = ""
    Public Property Vo_Egresos As String = ""
    Public Property Vo_Saldo As String = ""
    Public Property Vo_Diferencia As String = ""
    Public Property Vo_Usuario As String = ""
    Public Property Vo_Hora As String = ""
    Public Property Vo_Caja As String = ""

End Class
Public Class Cl_Numero_Arqueos
    Property No_ID_Arqueos As String = ""
End Class
Public Class Cl_Configuracion_Empresa
    Property Ce_Fecha As String = ""
End Class
Public Class Cl_Numero_Equipos
    Property No_ID_Equipos As String = ""
End Class
''' <summary>
''' Unlike the order, client and cash-count classes, this one has no ID property of its own.
''' </summary>
Public Class Equipo_Online
    Public Property Eq_Fecha As String = ""

    Public Property Eq_Empresa As String = ""

    Public Property Eq_Tipo As String = ""

    Public Property Eq_Propietario As String = ""

    Public Property Eq_Marca As String = ""

    Public Property Eq_Serial As String = ""

    Public Property Eq_Estado As String = ""

End Class
Public Class Cl_Asesorias
    Property No_ID_Asesorias As String = ""
End Class
''' <summary>
''' Scores are text, and As_Puntaje is not derived here from the four partial scores.
''' </summary>
Public Class Asesoria_Online
    Public Property As_Fecha As String = ""
    Public Property As_Empresa As String = ""
    Public Property As_Hora_Inicio As String = ""
    Public Property As_Hora_Final As String = ""
    Public Property As_Asesor As String = ""
    Public Property As_Version As String = ""
    Public Property As_Puntaje_Arqueo As String = ""
    Public Property As_Puntaje_Diferencia As String = ""
    Public Property As_Puntaje_Inventario As String = ""
    Public Property As_Puntaje_Daños As String = ""
    Public Property As_Puntaje As String = ""
End Class
End Module
