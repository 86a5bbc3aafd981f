Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Servicio para manejo de escalado DPI
''' </summary>
Public Interface IDpiService

    ''' <summary>
    ''' Configura el escalado DPI para un formulario
    ''' </summary>
    Sub ConfigureFormDpi(form As Form, designDpi As UInteger, targetSize As Size, Optional centerScreen As Boolean = False)

    ''' <summary>
    ''' Obtiene el DPI actual del sistema
    ''' </summary>
    Function GetCurrentDpi() As UInteger

    ''' <summary>
    ''' Calcula el escalado necesario
    ''' </summary>
    Function CalculateScaleFactor(designDpi As UInteger) As Single

    ''' <summary>
    ''' Aplica escalado a un control específico
    ''' </summary>
    Sub ScaleControl(control As Control, scaleFactor As Single)

    ''' <summary>
    ''' Escala todos los controles de un formulario
    ''' </summary>
    Sub ScaleControls(controls As Control.ControlCollection, scaleFactor As Single)

    ''' <summary>
    ''' Verifica si el DPI actual requiere escalado
    ''' </summary>
    Function RequiresScaling(designDpi As UInteger) As Boolean

    ''' <summary>
    ''' Obtiene información del DPI actual
    ''' </summary>
    Function GetDpiInfo(form As Form) As String

End Interface
