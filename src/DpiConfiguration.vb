Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Configuración centralizada para manejo de DPI en el sistema Callavia
''' Unifica todas las constantes y configuraciones relacionadas con escalado DPI
''' </summary>
Public Class DpiConfiguration

#Region "Constantes DPI"
    ''' <summary>
    ''' DPI estándar (96 DPI - 100%)
    ''' </summary>
    Public Const DPI_96 As UInteger = 96UI

    ''' <summary>
    ''' DPI alto (144 DPI - 150%)
    ''' </summary>
    Public Const DPI_144 As UInteger = 144UI

    ''' <summary>
    ''' DPI muy alto (192 DPI - 200%)
    ''' </summary>
    Public Const DPI_192 As UInteger = 192UI

    ''' <summary>
    ''' Tag para controles de título
    ''' </summary>
    Public Const TAG_TITULO_CONTROL As String = "Titulo Control"
#End Region

#Region "Tamaños Base para Formularios - DPI 144"
    ''' <summary>
    ''' Tamaño para formularios grandes (ventanas principales)
    ''' </summary>
    Public Shared ReadOnly TAMAÑO_GRANDE As New Size(1800, 924)

    ''' <summary>
    ''' Tamaño para formularios medianos (diálogos, listados)
    ''' </summary>
    Public Shared ReadOnly TAMAÑO_MEDIANO As New Size(1100, 1019)

    ''' <summary>
    ''' Tamaño para formularios pequeños (diálogos simples, confirmaciones)
    ''' </summary>
    Public Shared ReadOnly TAMAÑO_PEQUEÑO As New Size(1000, 600)
#End Region

#Region "Factores de Escala"
    ''' <summary>
    ''' Factor de escala de 96 DPI (100%) a 144 DPI (150%)
    ''' </summary>
    Public Shared ReadOnly FACTOR_96_TO_144 As Single = 1.5F

    ''' <summary>
    ''' Factor de escala de 144 DPI (150%) a 96 DPI (100%)
    ''' </summary>
    Public Shared ReadOnly FACTOR_144_TO_96 As Single = 2.0F / 3.0F
#End Region

#Region "Métodos de Configuración"
    ''' <summary>
    ''' Obtiene la altura objetivo para labels con dimensiones exactas
    ''' </summary>
    ''' <param name="dpi">DPI actual</param>
    ''' <returns>Altura en píxeles para el DPI</returns>
    Public Shared Function GetLabelHeight(dpi As UInteger) As Integer
        ' 96 and 144 use fixed heights. At 96, 26 is taller than 35 scaled by 2/3 (23.3), so the
        ' heights do not follow a single ratio.
        Select Case dpi
            Case DPI_96
                Return 26 ' DPI 96 (100%) - altura exacta
            Case DPI_144
                Return 35 ' DPI 144 (150%) - altura exacta
            ' Any other DPI scales the 144 height: 192 gives 35 × 192/144 = 46.67 → 47, and 120
            ' gives 29.17 → 29.
            Case Else
                ' Escalado proporcional basado en 144
                Return CInt(35 * (CSng(dpi) / DPI_144))
        End Select
    End Function
#End Region

End Class
