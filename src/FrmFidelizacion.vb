Option Compare Text
Imports System.Drawing.Printing
Imports iTextSharp.text
Imports iTextSharp.text.pdf

''' <summary>
''' Windows form for a customer points program: it enrolls a customer, turns purchases made since
''' the last counted invoice into points, records accumulations and redemptions in the Fidelizacion
''' table, and keeps one running balance row per customer. Every query is built in the shared
''' Instruccion text before the matching Fun_ helper runs it.
''' </summary>
Public Class FrmFidelizacion
    Inherits DpiFormBaseOptimized
    
    ''' <summary>
    ''' Customer id taken from the combo, with single quotes doubled, then placed inside every WHERE
    ''' clause on this form.
    ''' </summary>
    Dim ID_Cliente As String
    ''' <summary>
    ''' Highest Ingresos invoice id seen for the customer; the next accumulation row stores it as
    ''' its ID_Factura.
    ''' </summary>
    Dim Ultimo_ID_Factura As Integer
    ''' <summary>
    ''' Cutoff invoice id: the highest ID_Factura among the customer's Fidelizacion rows, so only
    ''' purchases with a greater ID count toward new points.
    ''' </summary>
    Dim Ultimo_ID_Factura_Fidelizado As Integer
    Dim Puntos_Acumulables As Integer
    Dim Puntos_Totales As Integer
    ''' <summary>
    ''' ToShortDateString drops the time, so this holds midnight of the day the form was created,
    ''' and every row inserted from this form carries that day.
    ''' </summary>
    Dim Fecha As Date = Now.ToShortDateString

    Public Sub New()
        InitializeComponent()
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' -----------------------------------------------------------------------
        ' Colocar propiedades según security.ini Inicio
        ' -----------------------------------------------------------------------
        Me.BackColor = Color_Fondo

        'Botones
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Gestionar.ForeColor = Color_Label
        Gestionar.BackColor = Color_Form

        Acumular.ForeColor = Color_Label
        Acumular.BackColor = Color_Form

        Redimir.ForeColor = Color_Label
        Redimir.BackColor = Color_Form_Oscuro

        'Titulos
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label

        ' -----------------------------------------------------------------------
        ' Colocar propiedades según security.ini Fin
        ' -----------------------------------------------------------------------

        'Llenar Combo Cliente
        Dim Columna_ID As String = "ID"
        ' Instruccion is shared state read by the Fun_ helpers, so it must be set before each
        ' helper call.
        Instruccion = "SELECT " & Columna_ID & " FROM Clientes"
        Fun_Cargar_Combo_Box(Cmb_ID, "Datos", Columna_ID)

    End Sub

    Private Sub Llenar_Combo()

    End Sub

    Private Sub Gestionar_Cliente()
        ' Doubling single quotes keeps a quote in the id from closing the SQL string literal.
        ID_Cliente = Replace(Cmb_ID.Text, "'", "''")

        'Buscar Nombre
        Instruccion = "SELECT Nombre FROM Clientes "
        Instruccion = Instruccion & " WHERE  ID = '" & ID_Cliente & "'"
        Fun_Cargar_Dato_Unico(Txt_Cliente, "Datos", "")

        'Verificar si el Cliente esta inscrito
        Instruccion = "SELECT Count(Concepto) FROM Fidelizacion WHERE ID_Cliente = '" & ID_Cliente & "' AND Concepto = 'Inscripcion'"


        ' A zero count of Inscripcion rows means the customer is not enrolled yet.
        If Fun_Verificar_Consulta("Registros") = 0 Then
            If MsgBox("Este cliente no se encuentra registrado en el sistema de puntos, ¿Desea inscribirlo?", vbInformation + vbYesNo, Nombre_Empresa) = vbYes Then
                'Calcular la ultima factura
                Instruccion = "SELECT MAX(ID) FROM Ingresos "
                Dim Max_ID As String = Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString
                ' MAX over an empty Ingresos table gives a null, which ToString turns into "", so
                ' the cutoff falls back to 0.
                Ultimo_ID_Factura = If(Max_ID = "", "0", Max_ID)
                Instruccion = "INSERT INTO Fidelizacion (Fecha, Concepto, Estado, Id_Cliente, ID_Factura ) "
                ' Enrollment writes two rows: an Inscripcion marker and a Puntos row with no
                ' Cantidad, which holds the balance. Both carry the newest invoice id, so
                ' purchases made before enrollment never earn points.
                Instruccion = Instruccion & "VALUES ('" & Fecha & "','Inscripcion','Activa','" & ID_Cliente & "', " & Ultimo_ID_Factura & ")"
                Fun_Ejecutar_Consulta("Registros")
                Instruccion = "INSERT INTO Fidelizacion (Fecha, Concepto, Estado, Id_Cliente, ID_Factura ) "
                Instruccion = Instruccion & "VALUES ('" & Fecha & "','Puntos','Activa','" & ID_Cliente & "', " & Ultimo_ID_Factura & ")"
                Fun_Ejecutar_Consulta("Registros")

            Else
                ' If the user declines, both counters are cleared and the grids are not reloaded.
                Puntos_Totales = 0
                Puntos_Acumulables = 0
                Exit Sub
            End If
        End If

        'Capturar el ID del cliente fidelizado
        Instruccion = "SELECT MAX(ID_Factura) FROM Fidelizacion "
        Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "'"
        ' The max covers every row the customer has (Inscripcion, Acumulacion, Redencion), so the
        ' newest accumulation moves the cutoff forward.
        Ultimo_ID_Factura_Fidelizado = Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString

        'Buscar puntos Totales
        Instruccion = "SELECT Cantidad FROM Fidelizacion"
        Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "' AND Concepto = 'Puntos' "

        ' Right after enrollment the Puntos row has no Cantidad, the value reads as "", and the
        ' balance is taken as 0.
        If Not Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString = "" Then
            Puntos_Totales = Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString
        Else
            Puntos_Totales = 0
        End If

        'Llenar Grid
        LlenarGrid()

    End Sub

    Private Sub LlenarGrid()
        'Compras
        Instruccion = "SELECT ID, Fecha, SUM(Total) as Total FROM Ingresos "
        ' Only invoices after the cutoff that are not 'Anulada' are listed. Grouping by ID and
        ' Fecha gives one row per invoice with its summed Total.
        Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "' AND ID > " & Ultimo_ID_Factura_Fidelizado & " AND Estado <> 'Anulada'"
        Instruccion = Instruccion & " GROUP BY ID, Fecha"

        Fun_Cargar_Tabla(Compras, "Registros")
        Compras.AutoResizeColumns()
        ' The "c0" format shows Total as currency with no decimals.
        Compras.Columns("Total").DefaultCellStyle.Format = "c0"
        Compras.Columns("ID").Width = "70"
        Compras.Columns("Fecha").Width = "120"
        Compras.Columns("Total").Width = "158"

        'Calcular ultimo ID de Factura
        Instruccion = "SELECT MAX(ID) FROM Ingresos"
        Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "'"
        If Not Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString = "" Then
            ' This becomes the ID_Factura of the next Acumulacion row. If the customer has no
            ' invoices, the cutoff is kept, so it never goes back to an empty value.
            Ultimo_ID_Factura = Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString
        Else
            Ultimo_ID_Factura = Ultimo_ID_Factura_Fidelizado
        End If


        ' The history must load before points are calculated, because the calculation reads the
        ' Compras row count filled above.
        LlenarGrid_Detalle()
        Calcular_Puntos_Acumulables()

    End Sub

    Private Sub LlenarGrid_Detalle()
        'Llenar Grid
        Instruccion = "SELECT Fecha, Concepto, Cantidad, Estado FROM Fidelizacion "
        ' The Puntos balance row is left out, so the history shows only enrollment, accumulations
        ' and redemptions, newest first.
        Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "' AND Concepto <> 'Puntos' "
        Instruccion = Instruccion & " ORDER BY ID DESC"


        Fun_Cargar_Tabla(Puntos, "Registros")
        Puntos.Columns("Fecha").Width = "90"
        Puntos.Columns("Concepto").Width = "100"
        Puntos.Columns("Cantidad").Width = "80"
        Puntos.Columns("Estado").Width = "75"
        Puntos.Columns("Cantidad").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Txt_Puntos_Totales.Text = Puntos_Totales
    End Sub


    Private Sub Gestionar_Click(sender As Object, e As EventArgs) Handles Gestionar.Click
        Gestionar_Cliente()
    End Sub

    Private Sub Calcular_Puntos_Acumulables()
        ' Each listed invoice is worth 10 points whatever its amount. For example, 3 invoices
        ' after the cutoff give 30.
        Puntos_Acumulables = Compras.RowCount
        'calcular puntos
        Puntos_Acumulables = Puntos_Acumulables * 10
        Txt_Puntos.Text = Puntos_Acumulables
    End Sub

    Private Sub Acumular_Click(sender As Object, e As EventArgs) Handles Acumular.Click
        If Puntos_Acumulables > 0 Then
            'Aplicar puntos
            Instruccion = "INSERT INTO Fidelizacion (Fecha, Concepto, Cantidad, Estado, Id_Cliente, ID_Factura ) "
            ' Storing Ultimo_ID_Factura in the new row is what moves the cutoff past the invoices
            ' just counted.
            Instruccion = Instruccion & "VALUES ('" & Fecha & "','Acumulacion'," & Puntos_Acumulables & ",'Activa','" & ID_Cliente & "', " & Ultimo_ID_Factura & ")"
            Fun_Ejecutar_Consulta("Registros")

            'Obtener el maximo a partir de la última factura obtenida
            Instruccion = "SELECT MAX(ID_Factura) FROM Fidelizacion"
            Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "'"
            ' Reading the cutoff again right after the insert makes the LlenarGrid call below find
            ' no pending invoices, so the same purchases cannot be accumulated twice.
            Ultimo_ID_Factura_Fidelizado = Fun_Cargar_Variable_Unica("Registros").Rows(0)(0).ToString

            'Actualizar puntos
            Puntos_Totales += Puntos_Acumulables
            Instruccion = "UPDATE Fidelizacion Set "
            Instruccion = Instruccion & "Cantidad =" & Puntos_Totales & " "
            Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "' AND Concepto = 'Puntos' "
            Fun_Ejecutar_Consulta("Registros")
            LlenarGrid()
        End If
    End Sub

    Private Sub Redimir_Click(sender As Object, e As EventArgs) Handles Redimir.Click
        ' Input is needed only when the customer has a positive balance; an empty amount does
        ' nothing and shows no message.
        If Puntos_Totales > 0 And Not Txt_Cantidad.Text = "" Then
            Dim Puntos_Redimir As Integer = Txt_Cantidad.Text
            'Descontar puntos
            If Puntos_Redimir <= Puntos_Totales And Puntos_Redimir > 0 Then
                Instruccion = "INSERT INTO Fidelizacion (Fecha, Concepto, Cantidad, Estado, Id_Cliente, ID_Factura ) "
                ' The redemption reuses the current cutoff as its ID_Factura, so MAX(ID_Factura)
                ' does not change and pending purchases stay pending.
                Instruccion = Instruccion & "VALUES ('" & Fecha & "','Redencion'," & Puntos_Redimir & ",'Activa','" & ID_Cliente & "', " & Ultimo_ID_Factura_Fidelizado & ")"
                Fun_Ejecutar_Consulta("Registros")

                'Actualizar puntos
                Puntos_Totales -= Puntos_Redimir
                Instruccion = "UPDATE Fidelizacion Set "
                Instruccion = Instruccion & "Cantidad =" & Puntos_Totales & " "
                Instruccion = Instruccion & " WHERE ID_Cliente = '" & ID_Cliente & "' AND Concepto = 'Puntos' "
                Fun_Ejecutar_Consulta("Registros")
                ' Only the history and balance are redrawn; the pending purchases and their points
                ' cannot have changed here.
                LlenarGrid_Detalle()
            Else
                MsgBox("No se puede redimir esta cantidad de puntos", vbCritical, Nombre_Empresa)
                Txt_Cantidad.Focus()
            End If
        End If
    End Sub

    Private Sub Anular_Click(sender As Object, e As EventArgs) Handles Anular.Click

    End Sub
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        ' Dispose is called right after Close, so the form instance is not reused after it is
        ' closed.
        Dispose()
    End Sub


    Private Sub Boton_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Cliente.KeyPress
        ' Enter in the customer name box is passed to the shared helper with no target control.
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_Cliente.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    ''' <summary>
    ''' The combo's KeyDown goes to the shared combo Enter helper.
    ''' </summary>
    Private Sub Boton_Enter_Combo(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cmb_ID.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cmb_ID.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub

    ''' <summary>
    ''' Keypresses in the amount box go through Fun_Solo_Numeros before Redimir_Click reads the
    ''' box's text as an Integer.
    ''' </summary>
    Private Sub Solo_Numeros_Textos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Cantidad.KeyPress
        Fun_Solo_Numeros(sender, e)
    End Sub

End Class
