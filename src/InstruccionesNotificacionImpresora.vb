''' <summary>
''' Mensajes de instrucciones para el usuario cuando la impresora no está disponible
''' </summary>
Public Module InstruccionesNotificacionImpresora
    
    ''' <summary>
    ''' Instrucción 1: Verificar que la impresora esté encendida
    ''' </summary>
    Public Const INSTRUCCION_ENCENDIDA As String = "Verificar si está encendida"
    
    ''' <summary>
    ''' Instrucción 2: Verificar conexión USB
    ''' </summary>
    Public Const INSTRUCCION_USB As String = "Verificar que esté conectada correctamente al PC por USB"
    
    ''' <summary>
    ''' Instrucción 3: Verificar que tenga papel
    ''' </summary>
    Public Const INSTRUCCION_PAPEL As String = "Verificar que tenga papel"
    
    ''' <summary>
    ''' Texto de introducción
    ''' </summary>
    Public Const TEXTO_INTRODUCCION As String = "La impresora no está disponible. Verifique lo siguiente:"
    
    ''' <summary>
    ''' Obtiene todas las instrucciones como array
    ''' </summary>
    Public Function ObtenerInstrucciones() As String()
        ' Array order is the display order: power, USB, then paper. Each call returns a new array,
        ' so callers may change it without affecting others.
        Return {
            INSTRUCCION_ENCENDIDA,
            INSTRUCCION_USB,
            INSTRUCCION_PAPEL
        }
    End Function
    
End Module
