Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Servicio para validaciones de datos y formularios
''' </summary>
Public Class ValidationService

    ''' <summary>
    ''' Valida que el texto solo contenga números enteros
    ''' </summary>
    Public Shared Function ValidarSoloNumeros(e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        ' Control characters such as Backspace must pass so editing keys still work. Setting
        ' Handled keeps the rejected key out of the text box.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Valida que el texto contenga números con decimales
    ''' </summary>
    Public Shared Function ValidarDecimales(e As System.Windows.Forms.KeyPressEventArgs, textoActual As String) As Boolean
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            ' Permitir solo un punto decimal
            If e.KeyChar = "."c AndAlso Not textoActual.Contains(".") Then
                Return True
            End If
            e.Handled = True
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Valida que el teléfono tenga 10 dígitos
    ''' </summary>
    Public Shared Function ValidarTelefono(telefono As String, ByRef mensajeError As String) As Boolean
        ' Whitespace-only input counts as empty. This check runs first so the length check never
        ' sees Nothing.
        If String.IsNullOrWhiteSpace(telefono) Then
            mensajeError = "El teléfono no puede estar vacío"
            Return False
        End If

        ' Length is checked before content, so "555-123-456" reports a length error. Exactly 10
        ' characters are required, with no separators or prefix.
        If telefono.Length <> 10 Then
            mensajeError = "El teléfono debe tener 10 dígitos"
            Return False
        End If

        ' Char.IsDigit accepts any Unicode decimal digit, not only 0-9.
        If Not telefono.All(AddressOf Char.IsDigit) Then
            mensajeError = "El teléfono solo puede contener números"
            Return False
        End If

        mensajeError = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Valida que un campo no esté vacío
    ''' </summary>
    Public Shared Function ValidarCampoRequerido(valor As String, nombreCampo As String, ByRef mensajeError As String) As Boolean
        If String.IsNullOrWhiteSpace(valor) Then
            mensajeError = $"El campo '{nombreCampo}' es obligatorio"
            Return False
        End If

        mensajeError = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Valida que la cantidad sea mayor a cero
    ''' </summary>
    Public Shared Function ValidarCantidadPositiva(cantidad As Decimal, ByRef mensajeError As String) As Boolean
        ' Zero is rejected here, while ValidarPrecio accepts a zero price.
        If cantidad <= 0 Then
            mensajeError = "La cantidad debe ser mayor que cero"
            Return False
        End If

        mensajeError = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Valida que el precio sea positivo
    ''' </summary>
    Public Shared Function ValidarPrecio(precio As Decimal, ByRef mensajeError As String) As Boolean
        If precio < 0 Then
            mensajeError = "El precio no puede ser negativo"
            Return False
        End If

        mensajeError = String.Empty
        Return True
    End Function

End Class
