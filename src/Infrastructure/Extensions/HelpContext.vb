Option Compare Text

Imports System.Windows.Forms

Namespace Infrastructure.Extensions
''' <summary>
''' Contexto de ayuda para un control/formulario
''' Contiene toda la información necesaria para mostrar la ayuda al usuario
''' </summary>
Public Class HelpContext
    ''' <summary>Título descriptivo de la ayuda</summary>
    Public Property Title As String

    ''' <summary>Descripción detallada de la funcionalidad</summary>
    Public Property Description As String

    ''' <summary>URL o path a documentación extendida (opcional)</summary>
    Public Property Url As String

    ''' <summary>Información adicional específica del control</summary>
    Public Property AdditionalInfo As Dictionary(Of String, String)

    ''' <summary>Nombre del control al que aplica esta ayuda</summary>
    Public Property ControlName As String

    ''' <summary>Nombre del formulario al que pertenece el control</summary>
    Public Property FormName As String

    ''' <summary>
    ''' Creating the dictionary here means AdditionalInfo is never Nothing after construction, so
    ''' callers can add entries without a null check.
    ''' </summary>
    Public Sub New()
        AdditionalInfo = New Dictionary(Of String, String)()
    End Sub

    Public Sub New(controlName As String, formName As String, title As String, description As String)
        ' This chains to the parameterless constructor so AdditionalInfo is created before the
        ' other fields are set.
        Me.New()
        Me.ControlName = controlName
        Me.FormName = formName
        Me.Title = title
        Me.Description = description
    End Sub
End Class

''' <summary>
''' Implementación dummy/simple de IHelpProvider para demostración
''' Proporciona ayuda contextual básica sin dependencias externas
''' </summary>
''' <remarks>
''' Esta implementación:
''' - NO requiere archivos externos
''' - NO usa base de datos
''' - Provee ayuda codificada directamente (hardcoded)
''' - Sirve como ejemplo para implementar proveedores reales
''' </remarks>
Public Class DummyHelpProvider
    Implements IHelpProvider

    ''' <summary>
    ''' Obtiene ayuda contextual para un control (dummy)
    ''' Retorna información básica hardcoded
    ''' </summary>
    Public Function GetHelpContext(controlName As String, formName As String) As HelpContext Implements IHelpProvider.GetHelpContext
        ' Ayuda por defecto genérica
        Dim title = $"Ayuda: {controlName}"
        ' Any name falls back to a generic description, so this never returns Nothing or an empty
        ' description.
        Dim description = GetDefaultDescription(controlName)

        ' This always returns a new context, even for unknown control names.
        Return New HelpContext(controlName, formName, title, description)
    End Function

    ''' <summary>
    ''' Obtiene una descripción por defecto basada en el nombre del control
    ''' </summary>
    ''' <remarks>
    ''' Método de ayuda que proporciona descripciones predefinidas para
    ''' controles comunes.
    ''' </remarks>
    Private Function GetDefaultDescription(controlName As String) As String
        ' Because Option Compare Text is set for this file, these matches ignore case, so
        ' "btnnuevo" matches "BtnNuevo". A Nothing name matches no case and reaches Case Else.
        Select Case controlName
            Case "BtnNuevo"
                Return "Crea un nuevo item (insumo) en el sistema. Complete los campos Nombre, Costo y Grupo antes de guardar."
            Case "BtnGuardar"
                Return "Guarda los cambios realizados en el item seleccionado. Asegúrese de haber completado todos los campos requeridos."
            Case "Eliminar"
                Return "Elimina permanentemente el item seleccionado. Esta acción no se puede deshacer."
            Case "BtnBuscar", "TxtBuscar"
                Return "Busca items por nombre. Escriba parte del nombre y presione Enter o haga clic en el botón de búsqueda."
            Case "Txt_Insumo"
                Return "Nombre del insumo. Máximo 100 caracteres. Solo letras, números, espacios, guion y underscore."
            Case "Txt_Costo"
                Return "Costo del insumo. Solo números y separador decimal. Se formatea automáticamente al salir del campo."
            Case "Cmb_Grupo"
                Return "Grupo al que pertenece el insumo. Seleccione de la lista desplegable."
            Case Else
                Return $"Ayuda para {controlName}. Funcionalidad en desarrollo."
        End Select
    End Function

    ''' <summary>
    ''' Muestra un mensaje de ayuda simple (implementación dummy)
    ''' </summary>
    ''' <remarks>
    ''' Esta versión muestra un MessageBox simple como demostración.
    ''' </remarks>
    Public Sub ShowHelp(context As HelpContext) Implements IHelpProvider.ShowHelp
        ' A missing context shows a fixed message instead of throwing.
        If context Is Nothing Then
            MessageBox.Show(
                "No hay ayuda disponible para este elemento.",
                "Ayuda",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information
            )
            ' This return keeps the code below from dereferencing a null context.
            Return
        End If

        ' Construir mensaje de ayuda
        Dim helpMessage = $"{context.Title}{vbNewLine}{vbNewLine}{context.Description}"

        ' A blank or whitespace-only Url adds no link line, so the message ends after the
        ' description.
        If Not String.IsNullOrWhiteSpace(context.Url) Then
            helpMessage &= $"{vbNewLine}{vbNewLine}Para más información, visite: {context.Url}"
        End If

        ' Mostrar ayuda
        MessageBox.Show(
            helpMessage,
            "Ayuda contextual",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information
        )
    End Sub

End Class
End Namespace
