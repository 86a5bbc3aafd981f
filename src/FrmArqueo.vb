' Reconciles one day's cash drawer. Income, credit payments and expenses for the date in Dtp_Fecha
' are read from the "Registros" database by setting the shared Instruccion text and calling
' Fun_Consulta_Fecha, and the totals are written into text boxes. The expected balance is then
' compared with the notes and coins counted on the form. Load and a date change both run
' LlenarDatos before Verificar_Arqueo, because the second reads the totals the first writes.
' Verificar_Arqueo either loads a stored count and locks editing, or unlocks the form for a new
' one. Confirmar stores the count and can forward it to an API or an online backup; Eliminar
' removes it. Option Compare Text makes the `=`, `<>` and `<` string comparisons in this file
' case-insensitive text comparisons, including the time-of-day cut-off check.
Option Compare Text

Imports System.Data.OleDb
Imports System.Text
Imports System.Text.Json
Imports System.Text.Json.Serialization

''' <summary>
''' Form that totals the day's movements, takes the physical cash count and stores, prints, sends or
''' deletes the resulting Arqueo row.
''' </summary>
Public Class FrmArqueo
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Time of the count shown on the form. It is cleared by Verificar_Arqueo, filled from a stored
    ''' row's Hora or stamped by Confirmar, printed on the receipt and sent to the API. The API send
    ''' uses the current time when it is empty.
    ''' </summary>
    Private Hora As String

    ''' <summary>
    ''' DPI configuration runs after InitializeComponent so that every designer control already
    ''' exists when the form is scaled.
    ''' </summary>
    Public Sub New()
        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Configuración DPI automática del formulario
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)

    End Sub

    Private Sub Arqueo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Ingresos.DefaultCellStyle.SelectionBackColor = Color_Form
        Egresos.DefaultCellStyle.SelectionBackColor = Color_Form
        Fun_Alto_Filas(Ingresos)
        Fun_Alto_Filas(Egresos)
        Fun_Alto_Filas(Ingresos_Externos)
        Fun_Alto_Filas(Egresos_Externos)

        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Abrir.ForeColor = Color_Label
        Abrir.BackColor = Color_Form
        Calculadora.ForeColor = Color_Label
        Calculadora.BackColor = Color_Form
        Imprimir.ForeColor = Color_Label
        Imprimir.BackColor = Color_Form
        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form
        Label10.BackColor = Color_Form
        Label11.BackColor = Color_Form
        Label12.BackColor = Color_Form
        Label13.BackColor = Color_Form
        Label14.BackColor = Color_Form
        Label15.BackColor = Color_Form
        Label16.BackColor = Color_Form
        Label17.BackColor = Color_Form
        Label18.BackColor = Color_Form
        Label19.BackColor = Color_Form
        Label20.BackColor = Color_Form
        Label21.BackColor = Color_Form
        Label22.BackColor = Color_Form
        Label23.BackColor = Color_Form
        Label24.BackColor = Color_Form
        Label25.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label
        Label10.ForeColor = Color_Label
        Label11.ForeColor = Color_Label
        Label12.ForeColor = Color_Label
        Label13.ForeColor = Color_Label
        Label14.ForeColor = Color_Label
        Label15.ForeColor = Color_Label
        Label16.ForeColor = Color_Label
        Label17.ForeColor = Color_Label
        Label18.ForeColor = Color_Label
        Label19.ForeColor = Color_Label
        Label20.ForeColor = Color_Label
        Label21.ForeColor = Color_Label
        Label22.ForeColor = Color_Label
        Label23.ForeColor = Color_Label
        Label24.ForeColor = Color_Label
        Label25.ForeColor = Color_Label

        Dim fechaInicio As Date
        ' Both sides are short time strings compared as text. Before the Hora_Arqueo cut-off the
        ' picker moves to yesterday, so a count done after midnight still belongs to the previous
        ' business day. The string result is converted back to a Date at midnight. Changing
        ' Dtp_Fecha.Value raises ValueChanged, which already reloads the data; the calls below
        ' load it again in every case.
        If Now.ToShortTimeString < Hora_Arqueo Then
            fechaInicio = DateAdd(DateInterval.Day, -1, Date.Now).ToShortDateString
            Dtp_Fecha.Value = fechaInicio
        End If

        ' The account combo starts on "Efectivo", matching the cash-only figures that LlenarDatos
        ' computes.
        Cmb_Caja.Text = "Efectivo"
        ' Totals must be filled before Verificar_Arqueo, because Calcular, reached from it, reads
        ' Txt_Ingresos and Txt_Egresos.
        LlenarDatos()
        Verificar_Arqueo()
        Permisos()

        '==============================
        '  VERIFICAR EL NOMBRE DE LA RESTRICCION
        '==============================
        Restriccion = "Arqueo"
        Restricciones.Restriccion_Version()
    End Sub
    ''' <summary>
    ''' Applies per-user restrictions from the first row of Usuario_Permisos.
    ''' </summary>
    Private Sub Permisos()
        Dim fecha As Date = Dtp_Fecha.Value

        '==============================
        '  PERMISOS DEL FORMULARIO
        '==============================

        If Usuario_Permisos.Rows(0).Item("Historial_Arqueo") = "No" Then
            Dtp_Fecha.Enabled = False
        End If

        ' The traceability button is shown only on the two named support machines.
        If Nombre_Pc = "PC-SOPORTE" Or Nombre_Pc = "PC-SOPORTE-02" Then
            Trazabailidad.Visible = True
        End If

    End Sub
    Private Sub LlenarDatos()
        '#############################################################
        '                VARIABLES PARA CALCULOS
        '#############################################################

        Dim fechaInicio As Date = Dtp_Fecha.Value.ToShortDateString
        ' The sums are Strings, but `+=` with a numeric cell value adds numerically under late
        ' binding and stores the text of the result. Example: "0" += 1500 gives "1500", then +=
        ' 2000 gives "3500".
        Dim sumaIngreso As String = 0
        Dim sumaEgreso As String = 0
        Dim sumaTransferencia As String = 0
        Dim sumaCreditos As String = 0
        Dim sumaEgresosExternos As String = 0
        Comando.Dispose()

        '  LIMPIA LOS DATOS ANTERIORES
        Ingresos.DataSource = Nothing
        Egresos.DataSource = Nothing
        Txt_Ingresos.Clear()
        Txt_Egresos.Clear()
        Txt_Transferencias.Clear()
        Txt_Creditos.Clear()
        Txt_Egresos_Externos.Clear()
        Txt_Saldo_Final.Clear()
        Txt_Saldo_Actual.Clear()
        Txt_Diferencia.Clear()

        '#############################################################
        '                LLENAR DATAGRID CAJA
        '#############################################################

        'DATAGRID INGRESOS

        Instruccion = "SELECT ID, SUM(Cantidad) as Productos, SUM(Total) as Total, Estado, Hora FROM Ingresos "
        ' Cash income: active sales from Ingresos plus cash credit payments ('Abono',
        ' 'Efectivo-Parcial') from Creditos. Grouping by ID, Estado and Hora collapses each sale's
        ' line items into one row with summed quantity and total.
        Instruccion += " WHERE  Fecha = @FechaInicio AND Estado = 'Activa'"
        Instruccion += " GROUP BY ID, Estado, Hora"
        Instruccion += " UNION ALL SELECT ID, SUM(Cantidad) as Productos, SUM(Total) as Total, Estado, Hora FROM Creditos "
        Instruccion += " WHERE Fecha = @FechaInicio AND (Estado = 'Abono' OR Estado = 'Efectivo-Parcial')"
        Instruccion += " GROUP BY ID, Estado, Hora"

        Ingresos.DataSource = Fun_Consulta_Fecha("Registros", fechaInicio)
        ' Rows from both tables are interleaved by ID, newest first, because the UNION has no
        ' ORDER BY.
        Ingresos.Sort(Ingresos.Columns("ID"), System.ComponentModel.ListSortDirection.Descending)
        Ingresos.Columns.Item("Hora").DefaultCellStyle.Format = "hh:mm tt"
        Ingresos.Columns.Item("Total").DefaultCellStyle.Format = "c0"
        Ingresos.Columns.Item("Productos").HeaderText = "Ingresos"
        Ingresos.AutoResizeColumns()

        For Each Fila As DataGridViewRow In Ingresos.Rows
            ' The status test matches the three statuses the query selects, so every listed row
            ' counts toward cash income.
            If Fila.Cells("Estado").Value = "Activa" Or Fila.Cells("Estado").Value = "Abono" Or Fila.Cells("Estado").Value = "Efectivo-Parcial" Then
                sumaIngreso += Fila.Cells("Total").Value
            End If
        Next
        Txt_Ingresos.Text = sumaIngreso

        'DATAGRID PARA INGRESOS EXTERNOS
        Instruccion = "SELECT ID, SUM(Cantidad) as Productos, SUM(Total) as Total, Estado, Hora FROM Ingresos "
        ' Non-cash income: credit, transfer and paid sales, plus transfer credit payments.
        Instruccion += " WHERE  Fecha = @FechaInicio AND (Estado = 'Credito' OR Estado = 'Transferencia' OR Estado = 'Pagada')"
        Instruccion += " GROUP BY ID, Estado, Hora"
        Instruccion += " UNION ALL SELECT ID, SUM(Cantidad) as Productos, SUM(Total) as Total, Estado, Hora FROM Creditos "
        Instruccion += " WHERE Fecha = @FechaInicio AND (Estado = 'Transferencia-Parcial' OR Estado= 'Abono-Transferencia')"
        Instruccion += " GROUP BY ID, Estado, Hora"

        Ingresos_Externos.DataSource = Fun_Consulta_Fecha("Registros", fechaInicio)
        Ingresos_Externos.Sort(Ingresos_Externos.Columns("ID"), System.ComponentModel.ListSortDirection.Descending)
        Ingresos_Externos.Columns.Item("Hora").DefaultCellStyle.Format = "hh:mm tt"
        Ingresos_Externos.Columns.Item("Total").DefaultCellStyle.Format = "c0"
        Ingresos_Externos.Columns.Item("Productos").HeaderText = "Ingresos Externos"
        Ingresos_Externos.AutoResizeColumns()

        For Each Fila As DataGridViewRow In Ingresos_Externos.Rows
            ' Only the three transfer statuses go into Txt_Transferencias. 'Credito' and 'Pagada'
            ' rows are listed in the grid but are totalled separately into Txt_Creditos below.
            If Fila.Cells("Estado").Value = "Transferencia" Or Fila.Cells("Estado").Value = "Transferencia-Parcial" Or Fila.Cells("Estado").Value = "Abono-Transferencia" Then
                sumaTransferencia += Fila.Cells("Total").Value
            End If
        Next
        Txt_Transferencias.Text = sumaTransferencia

        'SUMA DE CREDITOS
        Instruccion = "SELECT SUM(Total) FROM Ingresos "
        ' SUM over no matching rows returns one row holding DBNull, whose ToString is empty. The
        ' check below turns that into 0.
        Instruccion += " WHERE  Fecha = @FechaInicio AND (Estado = 'Credito' OR Estado = 'Pagada')   "
        Txt_Creditos.Text = Fun_Consulta_Fecha("Registros", fechaInicio).Rows(0).Item(0).ToString
        If Txt_Creditos.Text = "" Then
            Txt_Creditos.Text = 0
        End If

        'CANTIDAD INGRESOS ANULADOS
        Instruccion = "SELECT COUNT(Total) FROM Ingresos "
        Instruccion += " WHERE  Fecha = @FechaInicio AND Estado = 'Anulada' "
        ' COUNT returns 0 rather than null when nothing matches, so no empty check is needed.
        Txt_Ingresos_Anulados.Text = Fun_Consulta_Fecha("Registros", fechaInicio).Rows(0).Item(0).ToString

        'DATAGRID EGRESOS
        Instruccion = "SELECT ID, Concepto, Total, Hora FROM Egresos "
        ' Only drawer expenses (Metodo 'Caja') that have a concept enter the cash balance.
        Instruccion += " WHERE  Fecha = @FechaInicio AND Concepto IS NOT NULL AND Metodo = 'Caja' "

        Egresos.DataSource = Fun_Consulta_Fecha("Registros", fechaInicio)
        Egresos.Sort(Egresos.Columns("ID"), System.ComponentModel.ListSortDirection.Descending)

        Egresos.Columns.Item("Hora").DefaultCellStyle.Format = "hh:mm tt"
        Egresos.Columns.Item("Total").DefaultCellStyle.Format = "c0"
        Egresos.Columns.Item("Concepto").HeaderText = "Egresos"
        Egresos.AutoResizeColumns()

        '  EGRESOS TOTALES
        For Each fila As DataGridViewRow In Egresos.Rows
            ' Every listed expense row is added, with no status filter.
            sumaEgreso += fila.Cells("Total").Value
        Next

        Txt_Egresos.Text = sumaEgreso
        '#############################################################

        'DATAGRID PARA EGRESOS EXTERNOS
        Instruccion = "SELECT ID, Concepto, Total, Hora FROM Egresos "
        ' Expenses paid outside the drawer are listed for reference and do not affect the cash
        ' balance.
        Instruccion += " WHERE  Fecha = @FechaInicio AND Concepto IS NOT NULL AND Metodo = 'Externo' "

        Egresos_Externos.DataSource = Fun_Consulta_Fecha("Registros", fechaInicio)
        Egresos_Externos.Sort(Egresos_Externos.Columns("ID"), System.ComponentModel.ListSortDirection.Descending)
        Egresos_Externos.Columns.Item("Hora").DefaultCellStyle.Format = "hh:mm tt"
        Egresos_Externos.Columns.Item("Total").DefaultCellStyle.Format = "c0"
        Egresos_Externos.Columns.Item("Concepto").HeaderText = "Egresos Externos"
        Egresos_Externos.AutoResizeColumns()

        'SUMA TOTAL EGRESOS EXTERNOS
        Instruccion = "SELECT SUM(Total) FROM Egresos "
        ' Unlike the grid query, this sum has no Concepto filter. External rows with a null
        ' concept count in the total but are not shown in the grid.
        Instruccion += " WHERE  Fecha = @FechaInicio AND Metodo = 'Externo' "
        Txt_Egresos_Externos.Text = Fun_Consulta_Fecha("Registros", fechaInicio).Rows(0).Item(0).ToString
        If Txt_Egresos_Externos.Text = "" Then
            Txt_Egresos_Externos.Text = 0
        End If


        ' EGRESOS ANULADOS
        Txt_Egresos_Anulados.Text = 0

    End Sub

    ''' <summary>
    ''' Looks for a stored count on the picked date. If one exists, its figures are loaded and the
    ''' form is locked. If not, the form is reset for a new count. Also toggles masking of the
    ''' sensitive totals for users without viewing permission.
    ''' </summary>
    Private Sub Verificar_Arqueo()
        '###################################################################
        '  VERIFICA QUE EXISTA UN ARQUEO DISPONIBLE PARA CUALQUIER USUARIO
        '###################################################################

        ' VALIDA SI EL ARQUEO CAJA PRINCIPAL ESTA LISTO PARA ABRIR ESTA CAJA
        Try
            Dim fechaInicio As Date = Dtp_Fecha.Value.ToShortDateString
            Dim fechaTermino As String = DateAdd(DateInterval.Day, 1, Dtp_Fecha.Value).ToShortDateString
            Dim dt As New DataTable
            ' Cleared first so that a date without a count does not keep the previous date's time.
            Hora = ""

            Comando.Dispose()
            Comando.CommandType = CommandType.Text
            Comando.Connection = Conexion_Registros

            Instruccion = "SELECT Saldo_Inicial, Saldo, ID, Hora FROM Arqueo "
            ' OleDb binds parameters by position, not by name, so they are added in the order
            ' their placeholders appear.
            Instruccion += " WHERE  Fecha >= @FechaInicio AND Fecha <= @FechaTermino "
            With Comando
                .CommandText = Instruccion
                .Parameters.AddWithValue("@FechaInicio", fechaInicio)
                .Parameters.AddWithValue("@FechaTermino", fechaInicio)
            End With

            Lector = Comando.ExecuteReader

            If Lector.HasRows Then
                ' With several rows for the date, each row overwrites the boxes, so the last row
                ' read is what remains displayed.
                While Lector.Read

                    '  DATOS PARA ARQUEOS ABIERTOS

                    Txt_Saldo_Inicial.Text = Lector.GetValue(0)
                    Txt_Saldo_Actual.Text = Lector.GetValue(1)
                    Txt_ID.Text = Lector.GetValue(2)

                    ' A null Hora column gives an empty ToString, which leaves Hora empty.
                    If Not (Lector.GetValue(3).ToString = "") Then
                        Hora = Lector.GetValue(3)
                    End If

                    Calcular()

                    ' A stored count cannot be edited; it has to be deleted with Eliminar and
                    ' entered again.
                    Txt_Saldo_Inicial.ReadOnly = True
                    Gpb_Billetes.Enabled = False
                    Gpb_Monedas.Enabled = False
                    Confirmar.Enabled = False
                    Eliminar.Enabled = True
                End While
                ' Once a count exists, users without Visualizar_Arqueo may see the totals, so the
                ' masks are removed.
                If Usuario_Permisos.Rows(0).Item("Visualizar_Arqueo") = "No" Then
                    Txt_Ingresos.PasswordChar = ""
                    Txt_Saldo_Final.PasswordChar = ""
                    Txt_Diferencia.PasswordChar = ""
                End If
            Else

                '  DATOS PARA ARQUEOS NUEVOS

                Txt_Saldo_Inicial.ReadOnly = False
                Gpb_Billetes.Enabled = True
                Gpb_Monedas.Enabled = True
                Confirmar.Enabled = True
                Eliminar.Enabled = False
                Txt_ID.Clear()
                Txt_Saldo_Inicial.Clear()

                ' Before a count is confirmed, income, expected balance and difference are masked
                ' for users without viewing permission.
                If Usuario_Permisos.Rows(0).Item("Visualizar_Arqueo") = "No" Then
                    Txt_Ingresos.PasswordChar = "*"
                    Txt_Saldo_Final.PasswordChar = "*"
                    Txt_Diferencia.PasswordChar = "*"
                End If

            End If

            ' The shared reader is closed on both the success and error paths before the shared
            ' command is disposed.
            Lector.Close()
            Comando.Dispose()

        Catch ex As Exception
            If Lector IsNot Nothing Then Lector.Close()
            Comando.Dispose()
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
        End Try

    End Sub

    ''' <summary>
    ''' Computes Saldo Final = initial + income − expenses, then Diferencia = counted − Saldo Final.
    ''' Example: initial 100000, income 350000, expenses 50000 gives 400000. A count of 395000 then
    ''' gives −5000. Any conversion error is shown in full and leaves the boxes as they were.
    ''' </summary>
    Private Sub Calcular()
        '#################################################################
        '  CALCULA TODOS LOS VALORES DEL ARQUEO PARA SABER SU CUADRATURA
        '#################################################################

        Try
            ' An empty initial balance is treated as 0 and written back into the box.
            If Txt_Saldo_Inicial.Text = "" Then
                Txt_Saldo_Inicial.Text = 0
            End If

            Dim saldoInicial As Integer = Txt_Saldo_Inicial.Text
            Dim saldoActual As Integer
            Dim ingresos As Integer
            Dim egresos As Integer

            If Txt_Ingresos.Text = "" Then
                ingresos = 0
                Txt_Ingresos.Text = 0
            Else
                ingresos = Txt_Ingresos.Text
            End If

            If Txt_Egresos.Text = "" Then
                egresos = 0
                Txt_Egresos.Text = 0
            Else
                egresos = Txt_Egresos.Text
            End If

            '  SALDO FINAL = SALDO INICIAL + INGRESOS - EGRESOS
            saldoActual = saldoInicial + ingresos - egresos

            Txt_Saldo_Final.Text = saldoActual

            '  DIFERENCIA = SALDO ACTUAL CAJA - SALDO FINAL
            Txt_Saldo_Inicial.Text = Format(CDec(Txt_Saldo_Inicial.Text), "$#,##0")
            ' Without a counted amount (new count, no denominations entered yet) the difference is
            ' left untouched.
            If Txt_Saldo_Actual.Text <> "" Then
                Txt_Diferencia.Text = CInt(Txt_Saldo_Actual.Text) - saldoActual
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Converts the denomination counts into cash value. Example: 3 notes in Txt_B50 and 4 coins in
    ''' Txt_M500 give 3×50000 + 4×500 = 152000. Each box must hold a whole number; the Leave and
    ''' Enter handlers write 0 into an emptied box before this runs.
    ''' </summary>
    Private Sub Efectivo()
        Dim SumaTotal As Integer
        Dim Billetes100, Billetes50, Billetes20, Billetes10, Billetes5, Billetes2, Billetes1 As Integer
        Dim Monedas1000, Monedas500, Monedas200, Monedas100, Monedas50 As Integer

        Billetes100 = Txt_B100.Text
        Billetes50 = Txt_B50.Text
        Billetes20 = Txt_B20.Text
        Billetes10 = Txt_B10.Text
        Billetes5 = Txt_B5.Text
        Billetes2 = Txt_B2.Text
        Billetes1 = Txt_B1.Text

        Monedas1000 = Txt_M1000.Text
        Monedas500 = Txt_M500.Text
        Monedas200 = Txt_M200.Text
        Monedas100 = Txt_M100.Text
        Monedas50 = Txt_M50.Text


        SumaTotal = (Billetes100 * 100000) + (Billetes50 * 50000) +
                    (Billetes20 * 20000) + (Billetes10 * 10000) +
                    (Billetes5 * 5000) + (Billetes2 * 2000) +
                    (Billetes1 * 1000) + (Monedas1000 * 1000) +
                    (Monedas500 * 500) + (Monedas200 * 200) +
                    (Monedas100 * 100) + (Monedas50 * 50)
        ' Format groups thousands with the current culture's separator. The stored figure then
        ' feeds Calcular's difference.
        Txt_Saldo_Actual.Text = Format(SumaTotal, "$#,##0")
        Calcular()
    End Sub

#Region "OTRAS FUNCIONES"
    ''' <summary>
    ''' A new date reloads the totals, then the stored count, in the same order as Load.
    ''' </summary>
    Private Sub Dtp_Fecha_ValueChanged(sender As Object, e As EventArgs) Handles Dtp_Fecha.ValueChanged
        LlenarDatos()
        Verificar_Arqueo()
    End Sub

#End Region

#Region "BOTONES"
    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        ' Both the counted total and the initial balance are required.
        If Txt_Saldo_Actual.Text <> "" And Txt_Saldo_Inicial.Text <> "" Then

            Dim fecha As String = Dtp_Fecha.Value.ToShortDateString
            ' Income and expenses are read from the boxes LlenarDatos filled. The initial balance
            ' box may already be in currency format.
            Dim saldoInicial As Integer = Txt_Saldo_Inicial.Text
            Dim ingresos As Integer = Txt_Ingresos.Text
            Dim egresos As Integer = Txt_Egresos.Text
            Dim usuario As String = Ventana_Principal.Txt_Usuario.Text
            Dim saldoActual As Integer
            Dim diferencia As Integer

            ' Recomputed right before saving, so the stored difference matches the current count.
            Call Calcular()

            diferencia = Txt_Diferencia.Text
            saldoActual = Txt_Saldo_Actual.Text
            ' The time is stamped at confirmation and is reused by the receipt, the API send and
            ' the online backup.
            Hora = DateTime.Now.ToShortTimeString

            '  INSERTA EL VALOR CALCULADO DE DIFERENCIA POR FECHA EN LA TABLA ARQUEO


            Instruccion = "INSERT INTO Arqueo (Fecha, Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario, Hora "
            ' Agregar campos de identificación de caja
            If Pc_Auxiliar = "Caja" Then
                Instruccion += ",Detalle, Caja"
            End If
            Instruccion += ")"
            Instruccion += "VALUES ('" & fecha & "', '" & saldoInicial & "', '" & ingresos & "', '" & egresos
            Instruccion += "', '" & saldoActual & "', '" & diferencia & "', '" & usuario.Replace("'", "''") & "', '" & Hora & "' "
            ' Agregar valores para identificación de caja
            If Pc_Auxiliar = "Caja" Then
                Instruccion += ",'Provicional', '2'"
            End If
            Instruccion += ")"
            Call Fun_Ejecutar_Consulta("Registros")


            ' The new row's ID is read back by date. The first row for that date is used, and
            ' Eliminar later deletes by that ID.
            Instruccion = "SELECT Id FROM Arqueo "
            Instruccion += " WHERE  Fecha = @FechaInicio"
            Txt_ID.Text = Fun_Consulta_Fecha("Registros", fecha).Rows(0).Item("Id").ToString

            ' Envía el arqueo a la API cuando el negocio no es el principal
            If Business_Id <> "Principal" Then
                EnviarArqueoAPI()
            End If

            ' Same locked state that Verificar_Arqueo uses for a stored count.
            Txt_Saldo_Inicial.ReadOnly = True
            Gpb_Billetes.Enabled = False
            Gpb_Monedas.Enabled = False
            Confirmar.Enabled = False
            Eliminar.Enabled = True

            If Usuario_Permisos.Rows(0).Item("Visualizar_Arqueo") = "No" Then
                Txt_Ingresos.PasswordChar = ""
                Txt_Saldo_Final.PasswordChar = ""
                Txt_Diferencia.PasswordChar = ""
            End If

            ' VERIFICA SI SE REALIZO EL ARQUEO DE AYER
            Dim fecha_actual As Date = Now.Date
            Dim fecha_inicio_actual As Date = (fecha_actual).ToShortDateString
            Dim fecha_inicio_Ayer As Date = DateAdd(DateInterval.Day, -1, fecha_inicio_actual)
            fecha_inicio_Ayer = fecha_inicio_Ayer.ToShortDateString
            If fecha = fecha_inicio_Ayer Then
                Arqueo_Realizado = "Si"
            End If

            ' SI EL PC ES CAJA SE UTILIZA PARA REGISTRAR AL FINAL DEL DIA EL RESPALDO
            If Pc_Auxiliar = "Caja" Then
                ' Caja machines also record the count online, tagged with caja "2". Eliminar uses
                ' the Detalle/Caja pair to find it again.
                Call Agregar_Arqueo_Online(2, fecha, saldoInicial, ingresos, egresos, saldoActual, diferencia, usuario, Hora, "2")
            End If


            ' DE LO CONTRARIO INDICA QUE HAY DATOS FALTANTES
        Else
            MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
            Txt_Saldo_Inicial.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Raises the "Apertura Cajon" action through Notificacion_Accion; the remaining arguments are
    ''' blanks.
    ''' </summary>
    Private Sub Abrir_Click(sender As Object, e As EventArgs) Handles Abrir.Click

        Notificacion_Accion("Apertura Cajon", "Otro", "Varios", "", "", "", "", Nothing, Nothing, Nothing)

    End Sub

    Private Sub Calculadora_Click(sender As Object, e As EventArgs) Handles Calculadora.Click
        ' Launches the Windows calculator from its fixed system path with focus.
        Shell("C:\Windows\system32\calc.exe", AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' Printing is allowed only while Confirmar is disabled, which is the state after a stored
    ''' count is loaded or a new one is confirmed.
    ''' </summary>
    Private Sub Imprimir_Click(sender As Object, e As EventArgs) Handles Imprimir.Click
        If Confirmar.Enabled = False Then

            Try
                ' An empty Impresora_Factura is passed as empty, and the sheet then prints to the
                ' default printer.
                If Not FuncionesImpresion.EsImpresoraDisponible(If(Impresora_Factura <> "", Impresora_Factura, "")) Then
                    FuncionesImpresion.MostrarImpresoraNoDisponible(Nombre_Empresa)
                    Return
                End If

                If Impresora_Factura <> "" Then
                    HojaImpresion.PrinterSettings.PrinterName = Impresora_Factura
                End If
                HojaImpresion.Print()

            Catch ex As Exception
                If FuncionesImpresion.EsExcepcionImpresora(ex) Then
                    FuncionesImpresion.MostrarImpresoraNoDisponible(Nombre_Empresa)
                Else
                    MessageBox.Show("Error al imprimir: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Draws the receipt as one page. alturaInicial advances about 18 units per text line, with
    ''' wider gaps after titles and the difference line. Each Font is disposed before being
    ''' replaced.
    ''' </summary>
    Private Sub HojaImpresion_PrintPage(sender As Object, e As Printing.PrintPageEventArgs) Handles HojaImpresion.PrintPage
        ' Scaling is applied before any drawing, so all coordinates below use the adjusted scale.
        AjustarEscalaHoja(sender, e)
        Try
            Dim SaldoInicial As String = Txt_Saldo_Inicial.Text
            Dim Ingresos As String = Txt_Ingresos.Text
            Dim Egresos As String = Txt_Egresos.Text
            Dim Creditos As String = Txt_Creditos.Text
            Dim Transferencias As String = Txt_Transferencias.Text
            Dim EgresosExternos As String = Txt_Egresos_Externos.Text
            Dim SaldoFinal As String = Txt_Saldo_Final.Text
            Dim SaldoActual As String = Txt_Saldo_Actual.Text
            Dim Diferencia As String = Txt_Diferencia.Text
            Dim IngresosAnulados As String = Txt_Ingresos_Anulados.Text
            Dim EgresosAnulados As String = Txt_Egresos_Anulados.Text
            Dim Fecha As String = Dtp_Fecha.Text

            Dim fuente As Font = New Font("Arial", 15, FontStyle.Bold)
            Dim alturaInicial As Integer = 0

            alturaInicial += 30
            fuente.Dispose()
            fuente = New Font("Arial", 15, FontStyle.Bold)
            e.Graphics.DrawString("Arqueo de Caja", fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 22
            fuente.Dispose()
            fuente = New Font("Arial", 10, FontStyle.Regular)
            e.Graphics.DrawString("Fecha: " & Fecha, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Hora: " & Hora, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            ' Usuario here is the shared variable, not the user name captured in Confirmar_Click.
            e.Graphics.DrawString("Usuario: " & Usuario, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 22
            e.Graphics.DrawString("Saldo Inicial: " & SaldoInicial, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Ingresos: " & Ingresos, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Egresos: " & Egresos, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Saldo Final: " & SaldoFinal, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Saldo Actual: " & SaldoActual, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            fuente.Dispose()
            fuente = New Font("Arial", 12, FontStyle.Bold)
            e.Graphics.DrawString("Diferencia: " & Diferencia, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 30
            fuente.Dispose()
            fuente = New Font("Arial", 12, FontStyle.Bold)
            e.Graphics.DrawString("Datos Adicionales", fuente, Brushes.Black, 10, alturaInicial)
            fuente.Dispose()
            fuente = New Font("Arial", 10, FontStyle.Regular)
            alturaInicial += 18
            e.Graphics.DrawString("Transferencias: " & Transferencias, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Creditos: " & Creditos, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Egresos Ext: " & EgresosExternos, fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18
            e.Graphics.DrawString("Anulados: " & IngresosAnulados & " Ing - " & EgresosAnulados & " Egr", fuente, Brushes.Black, 10, alturaInicial)
            alturaInicial += 18

            ' Extra height from Fun_Extender_Factura pushes the final underscore mark further down
            ' the page.
            alturaInicial += Fun_Extender_Factura()

            fuente.Dispose()
            fuente = New Font("Arial", 8, FontStyle.Regular)
            e.Graphics.DrawString("_", fuente, Brushes.Black, 8, alturaInicial)
            fuente.Dispose()

            e.HasMorePages = False
        Catch ex As Exception
            MessageBox.Show("ERROR: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Turns displayed currency text back into a number by removing "$", commas and spaces.
    ''' Example: "$1,250,000" becomes 1250000 and "-$5,000" becomes −5000. Empty or unparseable
    ''' input returns 0, so a bad box sends 0 to the API.
    ''' </summary>
    Private Function LimpiarValorMoneda(ByVal valor As String) As Decimal
        Try
            If String.IsNullOrEmpty(valor) Then Return 0D
            Dim valorLimpio As String = valor.Replace("$", "").Replace(",", "").Replace(" ", "").Trim()
            Dim resultado As Decimal = 0D
            If Decimal.TryParse(valorLimpio, resultado) Then
                Return resultado
            Else
                Return 0D
            End If
        Catch ex As Exception
            Return 0D
        End Try
    End Function
    ''' <summary>
    ''' A valid ID is returned unchanged. Otherwise the result is "biz_" plus 26 characters, built
    ''' from the input's letters and digits, then hexadecimal digits of a SHA-256 hash of the
    ''' input, then zeros. Example: "Tienda 1" gives T1ENDA1 followed by 19 hash digits. The same
    ''' input always gives the same result.
    ''' </summary>
    Private Function PrepararBusinessId(ByVal businessIdOriginal As String, ByVal nombreEmpresa As String) As String
        Try
            ' Si ya tiene formato válido, usarlo directamente
            If EsBusinessIdValidoParaApi(businessIdOriginal) Then
                Return businessIdOriginal
            End If

            ' Preparar identificador base
            Dim identificadorBase As String = If(
        String.IsNullOrWhiteSpace(businessIdOriginal),
        "DEFAULT",
        businessIdOriginal.Trim()
    )

            ' Set: 0-9 + A-Z sin I,L,O,U (32 caracteres)
            Const caracteresValidos As String = "0123456789ABCDEFGHJKMNPQRSTVWXYZ"

            ' Generar exactamente 26 caracteres
            Dim ulidGenerado As New System.Text.StringBuilder(26)

            ' Primero, derivar del identificadorBase
            For Each c As Char In identificadorBase.ToUpper()
                ' Characters stop once 26 are collected, so only the start of a long name is used.
                If ulidGenerado.Length >= 26 Then Exit For

                ' Spaces and punctuation are skipped entirely.
                If Char.IsLetterOrDigit(c) Then
                    ' Convertir a forma válida de Crockford
                    Dim charValido As Char = c
                    Select Case c
                        Case "I"c
                            charValido = "1"c
                        Case "L"c
                            charValido = "7"c
                        Case "O"c
                            charValido = "0"c
                        Case "U"c
                            charValido = "V"c
                        Case Else
                            charValido = c
                    End Select

                    ' Verificar si está en el set válido
                    If caracteresValidos.Contains(charValido) Then
                        ulidGenerado.Append(charValido)
                    Else
                        ' Mapear a carácter válido en el set
                        Dim indice As Integer = Asc(charValido) Mod caracteresValidos.Length
                        ulidGenerado.Append(caracteresValidos(indice))
                    End If
                End If
            Next

            ' Si aún necesitamos más caracteres, usar un resumen fijo del identificador
            If ulidGenerado.Length < 26 Then
                Dim marcaTiempo As String
                Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                    ' BitConverter yields 64 uppercase hex digits once the dashes are removed.
                    ' These digits are all in the valid set and are enough to fill the remaining
                    ' positions.
                    marcaTiempo = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(identificadorBase))).Replace("-", "")
                End Using
                For Each c As Char In marcaTiempo
                    If ulidGenerado.Length >= 26 Then Exit For
                    ulidGenerado.Append(c)
                Next
            End If

            ' Si todavía necesitamos más, rellenar con ceros
            While ulidGenerado.Length < 26
                ulidGenerado.Append("0")
            End While

            ' Garantizar longitud exacta
            If ulidGenerado.Length > 26 Then
                ulidGenerado.Length = 26
            End If

            Return "biz_" & ulidGenerado.ToString()

        Catch ex As Exception
            ' Último recurso - usar el identificador original, recortar a 26 si es necesario
            Dim businessIdSimple As String = (If(businessIdOriginal, "DEFAULT")).Replace(" ", "").ToUpper()
            If businessIdSimple.Length > 26 Then
                businessIdSimple = businessIdSimple.Substring(0, 26)
            End If
            Return "biz_" & businessIdSimple.PadRight(26, "0"c)
        End Try
    End Function
    ''' <summary>
    ''' Accepts only "biz_" followed by exactly 26 Crockford Base32 characters, 30 in total.
    ''' StartsWith is case-sensitive, so "BIZ_" fails, while the 26 characters may be either case.
    ''' </summary>
    Private Function EsBusinessIdValidoParaApi(ByVal businessId As String) As Boolean
        If String.IsNullOrWhiteSpace(businessId) Then
            Return False
        End If

        ' Verificar longitud total: biz_ (4 caracteres) + 26 caracteres = 30 total
        If businessId.Length <> 30 Then
            Return False
        End If

        ' Verificar prefijo
        If Not businessId.StartsWith("biz_") Then
            Return False
        End If

        ' Verificar cadena ULID: exactamente 26 caracteres, válidos para Crockford
        Dim ulidPart As String = businessId.Substring(4)

        ' Patrón ULID Crockford Base32: 0-9A-Z, excluyendo I,L,O,U
        Const ulidPattern As String = "^[0-9A-HJKMNPQRSTVWXYZa-hjkmnpqrstvwxyz]{26}$"

        Return System.Text.RegularExpressions.Regex.IsMatch(ulidPart, ulidPattern)
    End Function
    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        ' The ID conversion requires Txt_ID to hold a number, set by Verificar_Arqueo or
        ' Confirmar.
        Dim ID As Integer = Txt_ID.Text
        Dim fecha As String = Dtp_Fecha.Value.ToShortDateString
        Dim diferencia As String = Txt_Diferencia.Text
        Dim SaldoActual As String = Txt_Saldo_Actual.Text
        Dim ingresos As String = Txt_Ingresos.Text
        Dim egresos As String = Txt_Egresos.Text
        Dim Transferencias As String = Txt_Transferencias.Text
        Dim IngresosAnulados As String = Txt_Ingresos_Anulados.Text
        Dim fechaActual As Date
        Dim fechaAyer As Date

        ' CONVIERTE LA FECHA ACTUAL EN DATE
        fechaActual = Now.ToShortDateString


        ' Before the cut-off, fecha is replaced by yesterday's date regardless of the picker. That
        ' date drives the permission check and the notification. The server lookup uses the picked
        ' date, and the delete itself still goes by ID.
        If Now.ToShortTimeString < Hora_Arqueo Then
            fechaAyer = DateAdd(DateInterval.Day, -1, Date.Now)
            fecha = fechaAyer.ToShortDateString
        End If

        ' VALIDA EL PERMISO PARA ELIMINAR ARQUEOS DE OTRAS FECHAS
        If fecha <> fechaActual AndAlso Not (Usuario_Permisos.Rows(0).Item("Modificar_Arqueos") = "Si") Then
            MsgBox("La opcion de eliminar este arqueo esta restringida", MsgBoxStyle.Exclamation, Nombre_Empresa)
            Return
        End If

        Dim respuesta As MsgBoxResult
        respuesta = MsgBox("¿Esta seguro que desea eliminar el arqueo del dia seleccionado?",
                                               MsgBoxStyle.YesNo + MsgBoxStyle.Information, Nombre_Empresa)
        If respuesta = MsgBoxResult.Yes Then
            ' Si el operador es igual a CAJA se elimina tambien en el servidor
            If Pc_Auxiliar = "Caja" Then
                ' Se consigue el detalle de guardado en la db de caja para identificar el arqueo en el servidor. 
                Instruccion = "SELECT Detalle FROM Arqueo "
                Instruccion += " WHERE  Fecha = @FechaInicio AND Caja = '2' "
                Dim arqueoId As String = Fun_Consulta_Fecha("Registros", Dtp_Fecha.Value.ToShortDateString).Rows(0).Item(0).ToString
                Call Eliminar_Arqueo_Online(arqueoId)
            End If

            '###########################################################
            '  DECLARAR INSTRUCCION PARA BORRAR DATOS DE LA BASE DE DATOS
            '###########################################################
            Instruccion = "DELETE ID FROM Arqueo WHERE ID = " & ID & " "
            Call Fun_Ejecutar_Consulta("Registros")
            ' The notification carries the deleted figures as they were displayed.
            Notificacion_Accion("Arqueo Realizado", "Eliminado", ingresos, fecha, SaldoActual, egresos, diferencia, Nothing, IngresosAnulados, Transferencias)

            ' The form goes back to the new-count state. Counted cash and totals stay in the
            ' boxes, so Calcular still shows a difference.
            Txt_Saldo_Inicial.ReadOnly = False
            Gpb_Billetes.Enabled = True
            Gpb_Monedas.Enabled = True
            Confirmar.Enabled = True
            Eliminar.Enabled = False
            Call Calcular()
            Txt_ID.Clear()
            Call Calcular()
            Txt_Saldo_Inicial.Focus()

            ' VERIFICA SI SE REALIZO EL ARQUEO DE AYER
            Dim fecha_actual As Date = Now.Date
            Dim fecha_inicio_actual As Date = (fecha_actual).ToShortDateString
            Dim fecha_inicio_Ayer As Date = DateAdd(DateInterval.Day, -1, fecha_inicio_actual)
            fecha_inicio_Ayer = fecha_inicio_Ayer.ToShortDateString
            If fecha = fecha_inicio_Ayer Then
                Arqueo_Realizado = "No"
            End If
            ' Masks are restored because no confirmed count remains.
            If Usuario_Permisos.Rows(0).Item("Visualizar_Arqueo") = "No" Then
                Txt_Ingresos.PasswordChar = "*"
                Txt_Saldo_Final.PasswordChar = "*"
                Txt_Diferencia.PasswordChar = "*"
            End If
        End If

    End Sub

    Private Sub Control_Registros_Click(sender As Object, e As EventArgs) Handles Trazabailidad.Click
        FrmControl_Registros.ShowDialog()
    End Sub

    Private Sub Busqueda_Click(sender As Object, e As EventArgs) Handles Busqueda.Click
        FrmAnalisis_Costos.ShowDialog()
    End Sub

    ''' <summary>
    ''' Closes the form and disposes it, so the next use needs a new instance.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        MyBase.Dispose()
    End Sub

#End Region

#Region "BOTONES ENTER"
    ''' <summary>
    ''' Enter handling for the read-only total boxes and the date picker is delegated to
    ''' Fun_Boton_Enter.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Ingresos.KeyPress, Txt_Egresos.KeyPress, Dtp_Fecha.KeyPress, Txt_Creditos.KeyPress, Txt_Transferencias.KeyPress, Txt_Egresos_Externos.KeyPress, Txt_Saldo_Final.KeyPress, Txt_Saldo_Actual.KeyPress, Txt_Diferencia.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Boton_Enter_Efectivo(sender As Object, e As KeyPressEventArgs) Handles Txt_M1000.KeyPress, Txt_M500.KeyPress, Txt_M200.KeyPress, Txt_M100.KeyPress, Txt_M50.KeyPress, Txt_B100.KeyPress, Txt_B50.KeyPress, Txt_B20.KeyPress, Txt_B10.KeyPress, Txt_B5.KeyPress, Txt_B2.KeyPress, Txt_B1.KeyPress
        ' And binds tighter than Or, so this is (33–47) Or (≥58). Punctuation and letters are
        ' blocked, while digits 48–57, space and control keys such as Backspace (8) and Enter (13)
        ' pass.
        If Asc(e.KeyChar) >= 33 And Asc(e.KeyChar) <= 47 Or Asc(e.KeyChar) >= 58 Then
            e.Handled = True
        End If
        ' Enter writes 0 into an empty box, suppresses the key and moves to the next control in
        ' tab order.
        If e.KeyChar = Chr(13) Then
            If ActiveControl.Text = String.Empty Then
                ActiveControl.Text = "0"
            End If
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Same key filter as the denomination boxes. Enter jumps straight to the first note box
    ''' instead of following tab order.
    ''' </summary>
    Private Sub Txt_Saldo_Inicial_Focus(sender As Object, e As KeyPressEventArgs) Handles Txt_Saldo_Inicial.KeyPress
        If Asc(e.KeyChar) >= 33 And Asc(e.KeyChar) <= 47 Or Asc(e.KeyChar) >= 58 Then
            e.Handled = True
        End If
        If e.KeyChar = Chr(13) Then
            If ActiveControl.Text = String.Empty Then
                ActiveControl.Text = "0"
            End If
            e.Handled = True
            Txt_B100.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Recalculation only happens once a difference exists, that is, after a count has been entered
    ''' or loaded.
    ''' </summary>
    Private Sub Txt_Saldo_Inicial_Leave(sender As Object, e As EventArgs) Handles Txt_Saldo_Inicial.Leave
        Fun_Formato_Moneda(sender, e, "$0")
        If Txt_Diferencia.Text <> "" Then
            Call Calcular()
        End If
    End Sub

    ''' <summary>
    ''' Arrow-key navigation across all editable and total boxes is delegated to
    ''' Fun_Felchas_Direccion.
    ''' </summary>
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Saldo_Inicial.KeyDown, Txt_M1000.KeyDown, Txt_M500.KeyDown, Txt_M200.KeyDown, Txt_M100.KeyDown, Txt_M50.KeyDown, Txt_B100.KeyDown, Txt_B50.KeyDown, Txt_B20.KeyDown, Txt_B10.KeyDown, Txt_B5.KeyDown, Txt_B2.KeyDown, Txt_B1.KeyDown, Txt_Ingresos.KeyDown, Txt_Egresos.KeyDown, Txt_Creditos.KeyDown, Txt_Transferencias.KeyDown, Txt_Egresos_Externos.KeyDown, Txt_Saldo_Final.KeyDown, Txt_Saldo_Actual.KeyDown, Txt_Diferencia.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

#End Region

#Region "MONEDA"

    ''' <summary>
    ''' A left denomination box is set to 0 if emptied, then the counted total and difference are
    ''' rebuilt.
    ''' </summary>
    Private Sub MiTextBox_Leave(sender As Object, e As EventArgs) Handles Txt_M1000.Leave, Txt_M500.Leave, Txt_M200.Leave, Txt_M100.Leave, Txt_M50.Leave, Txt_B100.Leave, Txt_B50.Leave, Txt_B20.Leave, Txt_B10.Leave, Txt_B5.Leave, Txt_B2.Leave, Txt_B1.Leave
        If sender.Text = String.Empty Then
            sender.Text = "0"
        End If
        Efectivo()
    End Sub

    ''' <summary>
    ''' Selecting the whole text on focus or click lets a typed count replace the previous value.
    ''' </summary>
    Private Sub Seleccionar_Texto(sender As Object, e As EventArgs) Handles Txt_Saldo_Inicial.GotFocus, Txt_M1000.GotFocus, Txt_M500.GotFocus, Txt_M200.GotFocus, Txt_M100.GotFocus, Txt_M50.GotFocus, Txt_B100.GotFocus, Txt_B50.GotFocus, Txt_B20.GotFocus, Txt_B10.GotFocus, Txt_B5.GotFocus, Txt_B2.GotFocus, Txt_B1.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub Seleccionar_Texto_Click(sender As Object, e As EventArgs) Handles Txt_Saldo_Inicial.Click, Txt_M1000.Click, Txt_M500.Click, Txt_M200.Click, Txt_M100.Click, Txt_M50.Click, Txt_B100.Click, Txt_B50.Click, Txt_B20.Click, Txt_B10.Click, Txt_B5.Click, Txt_B2.Click, Txt_B1.Click
        sender.SelectAll()
    End Sub

    ''' <summary>
    ''' Runs on every text change, including the sums that LlenarDatos and Calcular write, so those
    ''' boxes are shown in currency format.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Ingresos.TextChanged, Txt_Egresos.TextChanged, Txt_Creditos.TextChanged, Txt_Transferencias.TextChanged, Txt_Egresos_Externos.TextChanged, Txt_Saldo_Final.TextChanged, Txt_Saldo_Actual.TextChanged, Txt_Diferencia.TextChanged
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub

    ''' <summary>
    ''' Shows the form's current pixel size for DPI checks.
    ''' </summary>
    Private Sub Dep_Click(sender As Object, e As EventArgs) Handles Dep.Click

        MessageBox.Show("🎯 INFORMACIÓN DPI AUTOMÁTICA" & vbCrLf & vbCrLf &
                   "🖥️ Formulario: " & Me.Size.Width & "x" & Me.Size.Height & vbCrLf & vbCrLf &
                   "✅ El escalado DPI es automático y funciona correctamente",
                   "Sistema DPI Automático", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "ENVIO DE DATOS A LA API"

    ''' <summary>
    ''' Builds an Arqueo object from the form and sends it through ArqueoService. Every failure is
    ''' caught and reported as a message, because the local row is already saved by the time this
    ''' runs. The button text is restored at the end, and the button stays disabled.
    ''' </summary>
    Private Async Sub EnviarArqueoAPI()
        Try

            Dim originalConfirmarText As String = Confirmar.Text
            Confirmar.Text = "Enviando a API..."
            Confirmar.Enabled = False

            ' The ID is reshaped into the "biz_" + 26 form the API requires; Negocio_Id keeps the
            ' original value.
            Dim businessIdFinal As String = PrepararBusinessId(Business_Id, Nombre_Empresa)

            Console.WriteLine($"DEBUG: Business_Id generado: '{businessIdFinal}'")
            Console.WriteLine($"DEBUG: ¿Es válido?: {EsBusinessIdValidoParaApi(businessIdFinal)}")

            Dim arqueoAPI As New Arqueo() With {
        .Business_Id = businessIdFinal,
        .Negocio_Id = Business_Id
            }

            ' Tipos DateTime y TimeSpan correctos para la API
            arqueoAPI.Fecha = Dtp_Fecha.Value.Date
            ' Hora text such as "3:45 PM" is parsed and re-rendered as "15:45:00", giving a 15:45
            ' TimeSpan. With no Hora, the current time is used the same way.
            arqueoAPI.Hora = If(Not String.IsNullOrEmpty(Hora),
        TimeSpan.Parse(DateTime.Parse(Hora).ToString("HH:mm:ss")),
        TimeSpan.Parse(DateTime.Parse(DateTime.Now.ToShortTimeString).ToString("HH:mm:ss")))

            ' Usuario y valores monetarios del arqueo
            arqueoAPI.Usuario = Ventana_Principal.Txt_Usuario.Text.Trim()
            ' All amounts are read from the displayed, formatted text and converted through
            ' LimpiarValorMoneda.
            arqueoAPI.Saldo_Inicial = LimpiarValorMoneda(Txt_Saldo_Inicial.Text)
            arqueoAPI.Ingresos = LimpiarValorMoneda(Txt_Ingresos.Text)
            arqueoAPI.Egresos = LimpiarValorMoneda(Txt_Egresos.Text)
            arqueoAPI.Saldo_Final = LimpiarValorMoneda(Txt_Saldo_Final.Text)
            arqueoAPI.Saldo_Caja = LimpiarValorMoneda(Txt_Saldo_Actual.Text)
            arqueoAPI.Diferencia = LimpiarValorMoneda(Txt_Diferencia.Text)
            arqueoAPI.Transferencia = LimpiarValorMoneda(Txt_Transferencias.Text)
            arqueoAPI.Creditos = LimpiarValorMoneda(Txt_Creditos.Text)
            arqueoAPI.Egresos_Externos = LimpiarValorMoneda(Txt_Egresos_Externos.Text)

            ' Validar antes de enviar
            If String.IsNullOrEmpty(businessIdFinal) OrElse businessIdFinal.Length < 4 Then
                MessageBox.Show("Error: BusinessId inválido. El arqueo se guardó en la base de datos local.",
                       "Error Envío API", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Await returns to the UI thread, so the message boxes and the Finally block run
            ' there.
            Dim envioExitoso As Boolean = Await ArqueoService.Instance.EnviarArqueoAsync(arqueoAPI)

            If envioExitoso Then
                MessageBox.Show("Arqueo enviado exitosamente", Nombre_Empresa,
                       MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Error al enviar arqueo a la API" & vbCrLf & vbCrLf &
                       "El arqueo se guardó correctamente en la base de datos local.",
                       "Error Envío API", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show("Error al enviar arqueo a la API" & vbCrLf & vbCrLf &
           "El arqueo se guardó correctamente en la base de datos local.",
           "Error Envío API", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Restoring the button label is wrapped in its own Try so that a failure there cannot
            ' escape the Async Sub.
            Try
                Confirmar.Text = "Confirmar"
            Catch ex As Exception
            End Try
        End Try
    End Sub

    Private Async Sub ProbarConexionAPI()
        Try
            Dim tuvoExito As String = "Método pendiente de implementación"
            MessageBox.Show("🔍 Prueba de Conexión API" & vbCrLf & vbCrLf &
                       tuvoExito & vbCrLf & vbCrLf &
                       "🎯 URL: https://localhost:7069/api/arqueos",
                   "Estado de la API", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("💥 Error probando conexión API:" & vbCrLf & vbCrLf & ex.Message,
                   "Error de Prueba", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
