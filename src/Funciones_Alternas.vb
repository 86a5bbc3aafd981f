Option Compare Text

Imports System.Drawing.Printing

Public Module Funciones_Alternas

    ' Pulso ESC/POS del cajon: ESC p 0 25 250 (pin 2, 50 ms encendido, 500 ms apagado)
    Private ReadOnly Pulso_Cajon As String = ChrW(27) & "p" & ChrW(0) & ChrW(25) & ChrW(250)

    ''' <summary>
    ''' Abre el cajón monetario por la impresora de facturas.
    ''' </summary>
    Public Sub Abrir_Cajon()
        Using Hoja As New PrintDocument()
            Hoja.DocumentName = "Abrir Cajon"
            AddHandler Hoja.PrintPage, AddressOf Hoja_Cajon_PrintPage
            ImprimirDocumentoSeguro(Hoja, Impresora_Factura, "la apertura del cajon")
        End Using
    End Sub

    Private Sub Hoja_Cajon_PrintPage(sender As Object, e As PrintPageEventArgs)
        Using Fuente As New Font("Arial", 10, FontStyle.Regular)
            e.Graphics.DrawString(Pulso_Cajon, Fuente, Brushes.Black, 0, 0)
        End Using
        e.HasMorePages = False
    End Sub

End Module
