' Drives an inventory screen for supplies. On load, and whenever the date picker changes, it
' refills grids for sales, inventory movements, recipe assignments, current stock and monthly
' damages from two OLE DB connections, works stock back to the selected date and totals the cost
' of damages. The form leans on shared state defined elsewhere: the command Comando, the reader
' Lector, the SQL text Instruccion, the Respuesta array and the two connections. Each query step
' therefore reassigns them before use. Buscar_Informacion must run before Calcular_Inventario,
' because Calcular_Inventario reads the Historial, Movimientos and Asignados grids that
' Buscar_Informacion fills, and Calcular_Costos reads whatever the Daños grid holds. Separately,
' the form writes Excel count sheets listing supplies, reads a filled sheet back through OLE DB,
' records each difference as an adjustment movement and overwrites stored stock with the counted
' value.
Option Compare Text

Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

Public Class FrmInventario
    Inherits DpiFormBaseOptimized

    Public Sub New()

        ' Esta llamada es exigida por el diseñador. 
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent(). 
        ' Aplicar configuración de DPI optimizada
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub

    Private Sub FrmInventario_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Mtp_Fecha.TitleBackColor = Color_Form
        ' The short date string converts back to today at midnight, so the picker cannot move past
        ' today.
        Me.Mtp_Fecha.MaxDate = Now.ToShortDateString
        'establecer mindate basado en información de inventario
        Try
            Dim fechaInventario As DateTime
            ' Fecha_Inventario bounds how far back the picker may go; if it does not parse, or
            ' setting it throws (for example a MinDate later than MaxDate), the range falls back
            ' to one year before now.
            If DateTime.TryParse(Fecha_Inventario, fechaInventario) Then
                Me.Mtp_Fecha.MinDate = fechaInventario
            Else
                Me.Mtp_Fecha.MinDate = DateTime.Now.AddYears(-1)
            End If
        Catch ex As Exception
            Me.Mtp_Fecha.MinDate = DateTime.Now.AddYears(-1)
        End Try
        Me.BackColor = Color_Fondo
        'formato botones
        Me.Cerrar.ForeColor = Color_Label
        Me.Cerrar.BackColor = Color_Form

        Me.Examinar_Planilla.ForeColor = Color_Label
        Me.Examinar_Planilla.BackColor = Color_Form

        Me.Examinar.ForeColor = Color_Label
        Me.Examinar.BackColor = Color_Form

        Me.Crear.ForeColor = Color_Label
        Me.Crear.BackColor = Color_Form

        Me.Cargar.ForeColor = Color_Label
        Me.Cargar.BackColor = Color_Form

        Me.Historial_Insumo.ForeColor = Color_Label
        Me.Historial_Insumo.BackColor = Color_Form
        'textos 
        Me.Label1.BackColor = Color_Form
        Me.Label2.BackColor = Color_Form
        Me.Label3.BackColor = Color_Form
        Me.Label4.BackColor = Color_Form
        Me.Label5.BackColor = Color_Form
        Me.Label7.BackColor = Color_Form

        Me.Label1.ForeColor = Color_Label
        Me.Label2.ForeColor = Color_Label
        Me.Label3.ForeColor = Color_Label
        Me.Label4.ForeColor = Color_Label
        Me.Label5.ForeColor = Color_Label
        Me.Label7.ForeColor = Color_Label

        ' Respuesta(0) is reset to 0 before the version check, so only a nonzero value left by
        ' Restricciones.Restriccion_Version selects the reduced load without sales history.
        Respuesta(0) = 0
        Restriccion = "Inventario"
        Restricciones.Restriccion_Version()
        If Respuesta(0) = 0 Then
            Buscar_Informacion()
        Else
            Buscar_Informacion_Sin_Historial()
        End If

        ' Runs after either search so the damages total reflects whatever the Daños grid now
        ' holds.
        Calcular_Costos()

        'Desabilitar controles segun permisos
        If Usuario_Permisos.Rows(0).Item("Ajustes_Inventario") = "No" Then
            Gpb_Crear_Planilla.Enabled = False
            Gpb_Cargar_Planilla.Enabled = False
        End If
        If Usuario_Permisos.Rows(0).Item("Visualizar_Totales") = "No" Then
            Label1.Visible = False
            Txt_Costo.Visible = False
        End If


        'Funcion que al entrar el sistema pone visible o invisible el mtp 
        If Inventario_Realizado = "No" Then
            MsgBox("Debe realizar la verificacion de inventario para poder visualizar el inventario", MsgBoxStyle.Critical, Nombre_Empresa)
            Mtp_Fecha.Enabled = False
            Insumos.Columns("Inventario").Visible = False
        End If

    End Sub

    Private Sub Mtp_Fecha_DateChanged(sender As Object, e As DateRangeEventArgs) Handles Mtp_Fecha.DateChanged
        Try
            ' Order matters here: Buscar_Informacion rebuilds the grids and adds the empty
            ' Entradas, Salidas and Cantidad columns that Calcular_Inventario then fills.
            ' Calcular_Costos runs last, on the refreshed Daños grid.
            Buscar_Informacion()
            Calcular_Inventario()
            Calcular_Costos()
        Catch ex As Exception
            ' Lector is shared with the other methods, so it is closed before the message to avoid
            ' leaving a reader open on the connection.
            Lector.Close()
            MsgBox("Faltan datos para la busqueda", MsgBoxStyle.Critical, Nombre_Empresa)
        End Try
    End Sub

    ''' <summary>
    ''' Loads every grid needed to rebuild stock for the selected date. Sales and movements come
    ''' from Conexion_Registros, while recipe assignments and supplies come from Conexion_Datos. Any
    ''' failure closes Lector and shows the full exception text.
    ''' </summary>
    Private Sub Buscar_Informacion()
        Try
            'limpiar las tablas
            Historial.DataSource = Nothing
            Salidas.DataSource = Nothing
            ' Clearing the columns removes the unbound Entradas, Salidas and Cantidad columns
            ' added on the previous run, so they are not duplicated when re-added below.
            Insumos.Columns.Clear()
            Daños.DataSource = Nothing
            'cerrar consulta general
            Comando.Dispose()
            ' The range runs inclusively from the picked date up to today at midnight, both passed
            ' as dates through OleDb parameters.
            Dim Inv_Actual As String = Now.ToShortDateString
            Dim Inv_Desde As String = Mtp_Fecha.SelectionStart

            Dim ds As New DataSet
            'llenar el grid de insumos calculando las ventas registradas
            'buscar historial de consumo
            Comando.CommandType = CommandType.Text
            Comando.Connection = Conexion_Registros
            ' Sums units sold per product over the range, ignoring cancelled sales. For example,
            ' two sales of 3 and 1 units of one product give Ventas 4 for that product.
            Instruccion = "SELECT Producto, SUM(Cantidad) as Ventas FROM Ingresos WHERE Fecha >= @FechaInicio AND Fecha <= @FechaTermino AND Estado <> 'Anulada' GROUP BY Producto"
            With Comando
                .CommandText = Instruccion
                .Parameters.AddWithValue("@FechaInicio", Convert.ToDateTime(Inv_Desde))
                .Parameters.AddWithValue("@FechaTermino", Convert.ToDateTime(Inv_Actual))
            End With
            Dim Adaptador As New OleDb.OleDbDataAdapter(Comando)
            ds.Tables.Add("Historial")
            Adaptador.Fill(ds.Tables("Historial"))
            Historial.DataSource = ds.Tables("Historial")

            'buscar movimientos inventario
            Instruccion = "SELECT" _
                                  & " Insumo, " _
                                  & "SUM(Cantidad) AS Movimientos " _
                                  & "FROM" _
                                  & "   Movimientos_Inventario" _
                                  & " WHERE Fecha >= @FechaInicio AND Fecha <= @FechaTermino GROUP BY Insumo"
            With Comando
                .Parameters.Clear()
                .CommandText = Instruccion
                .Parameters.AddWithValue("@FechaInicio", Convert.ToDateTime(Inv_Desde))
                .Parameters.AddWithValue("@FechaTermino", Convert.ToDateTime(Inv_Actual))
            End With
            Dim c1 As New OleDb.OleDbDataAdapter(Comando)
            ds.Tables.Add("Movimientos")
            c1.Fill(ds.Tables("Movimientos"))
            ' Movements are grouped per supply, so each supply has at most one row here, which
            ' Calcular_Inventario looks up.
            Movimientos.DataSource = ds.Tables("Movimientos")


            'buscar salidas menos ventas
            Instruccion = "SELECT Producto as Salidas, SUM(Cantidad) as Cantidad FROM Ingresos " _
                & " WHERE Fecha = @FechaInicio AND Estado <> 'Anulada' GROUP BY Producto"
            With Comando
                .Parameters.Clear()
                .CommandText = Instruccion
                .Parameters.AddWithValue("@FechaInicio", Convert.ToDateTime(Inv_Desde))
            End With
            Dim s As New OleDb.OleDbDataAdapter(Comando)
            ds.Tables.Add("Salidas")
            s.Fill(ds.Tables("Salidas"))
            Salidas.DataSource = ds.Tables("Salidas")
            Salidas.Sort(Salidas.Columns("Salidas"), System.ComponentModel.ListSortDirection.Ascending)


            'buscar escandallos 
            Instruccion = "SELECT Producto, Insumo, Cantidad FROM Insumos_Asignados"

            Dim ad As New OleDb.OleDbDataAdapter(Instruccion, Conexion_Datos)
            ds.Tables.Add("Asignados")
            ad.Fill(ds.Tables("Asignados"))
            Asignados.DataSource = ds.Tables("Asignados")
            Asignados.Sort(Asignados.Columns("Insumo"), System.ComponentModel.ListSortDirection.Ascending)

            'buscar insumos en existencia
            Instruccion = "SELECT Insumo as Producto, Inventario FROM Insumos"
            Dim b As New OleDb.OleDbDataAdapter(Instruccion, Conexion_Datos)
            ds.Tables.Add("Insumos")
            b.Fill(ds.Tables("Insumos"))
            Insumos.DataSource = ds.Tables("Insumos")
            Insumos.Sort(Insumos.Columns("Producto"), System.ComponentModel.ListSortDirection.Ascending)
            ' These unbound columns take indices 2, 3 and 4 after Producto and Inventario.
            ' Calcular_Inventario writes into them by index, and they are hidden further down.
            Insumos.Columns.Add("Entradas", "Entradas")
            Insumos.Columns.Add("Salidas", "Salidas")
            Insumos.Columns.Add("Cantidad", "Cantidad")
            Dim REstar As String
            Dim Sumar As String
            REstar = "Daño"
            Sumar = "Ajuste-Daño"
            'Buscar Daños
            Instruccion = "SELECT Insumo, SUM(Cantidad) as Cantidad FROM Movimientos_Inventario "
            ' Damages cover the whole calendar month of the picked date, not the date range.
            ' Picking 15 March counts every negative Daño or Ajuste-Daño movement in March of that
            ' year.
            Instruccion = Instruccion & " WHERE " _
                & " MONTH(Fecha) =  " & Month(CDate(Inv_Desde)) & " AND  YEAR(Fecha) = " & Year(CDate(Inv_Desde)) & " AND Cantidad < 0 "
            Instruccion = Instruccion & " AND (Tipo = '" & REstar & "' OR Tipo = '" & Sumar & "') GROUP BY Insumo"
            ' The SQL is built in the shared Instruccion just before this call, which loads it
            ' into Daños using the "Registros" connection name; the header is renamed afterwards.
            Fun_Cargar_Tabla(Daños, "Registros")
            Daños.Columns("Insumo").HeaderText = "Daños Mensuales"
            '
            'Calcular Costo Inventario
            '
            Instruccion = "SELECT SUM(Inventario* Costo) AS Total FROM Insumos "
            Instruccion = Instruccion & " WHERE  Inventario>0 AND Costo>0"
            Fun_Cargar_Dato_Unico(Txt_Costo, "Datos", "0")

            If Not Insumos Is Nothing Then
                ' Numbers the row headers from 1, matching the 1-based start position typed into
                ' Txt_Inicial when building count sheets.
                For Each fila As DataGridViewRow In Insumos.Rows
                    fila.HeaderCell.Value = (fila.Index + 1).ToString()
                Next
            End If

            Comando.Dispose()
            ' Hides the three calculation columns added above, so the grid shows only the supply
            ' name and its stock.
            Insumos.Columns(2).Visible = False
            Insumos.Columns(3).Visible = False
            Insumos.Columns(4).Visible = False
            Insumos.AutoResizeColumns()
            ' Column 0 is made not sortable, presumably so the name order set by the earlier sort
            ' stays fixed; Crear_Click and Crear_Planilla_Inventario pick rows by index from that
            ' order.
            Insumos.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        Catch ex As Exception
            Lector.Close()
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reduced load used when the version check sets Respuesta(0). It fills only Insumos, Salidas
    ''' and Daños, leaving Historial, Movimientos and Asignados empty, so Calcular_Inventario would
    ''' find nothing to subtract.
    ''' </summary>
    Private Sub Buscar_Informacion_Sin_Historial()
        Try
            'limpiar las tablas
            Historial.DataSource = Nothing
            Salidas.DataSource = Nothing
            Insumos.Columns.Clear()
            Daños.DataSource = Nothing
            'cerrar consulta general
            Comando.Dispose()
            Dim Inv_Actual As String = Now.ToShortDateString
            Dim Inv_Desde As String = Mtp_Fecha.SelectionStart
            'carga principal de inventarios
            Instruccion = "SELECT Insumo as Producto, Inventario FROM Insumos"
            Fun_Cargar_Tabla(Insumos, "Datos")
            Insumos.Sort(Insumos.Columns("Producto"), System.ComponentModel.ListSortDirection.Ascending)
            Insumos.Columns.Add("Entradas", "Entradas")
            Insumos.Columns.Add("Salidas", "Salidas")
            Insumos.Columns.Add("Cantidad", "Cantidad")


            'buscar salidas menos ventas
            Instruccion = "SELECT Producto as Salidas, SUM(Cantidad) as Cantidad FROM Ingresos " _
                & " WHERE Fecha = @FechaInicio AND Estado = 'Activa' GROUP BY Producto"
            ' The picked date goes to Fun_Consulta_Fecha for the @FechaInicio parameter. This
            ' variant counts only sales in state 'Activa' instead of excluding 'Anulada'.
            Salidas.DataSource = Fun_Consulta_Fecha("Registros", CDate(Inv_Desde))
            Salidas.Sort(Salidas.Columns("Salidas"), System.ComponentModel.ListSortDirection.Ascending)

            Dim REstar As String
            Dim Sumar As String
            REstar = "Daño"
            Sumar = "Ajuste-Daño"
            'Buscar Daños
            Instruccion = "SELECT Insumo, SUM(Cantidad) as Cantidad FROM Movimientos_Inventario "
            ' Here the damages month is the current month, not the month of the picked date as in
            ' Buscar_Informacion.
            Instruccion = Instruccion & " WHERE " _
                & " MONTH(Fecha) =  " & Month(CDate(Inv_Actual)) & " AND  YEAR(Fecha) =  " & Year(CDate(Inv_Actual)) & " AND Cantidad < 0 "
            Instruccion = Instruccion & " AND (Tipo = '" & REstar & "'" _
                & " OR Tipo = '" & Sumar & "') GROUP BY Insumo"
            Fun_Cargar_Tabla(Daños, "Registros")
            Daños.Columns("Insumo").HeaderText = "Daños Mensuales"
            '
            'Calcular Costo Inventario
            '
            Instruccion = "Select SUM(Inventario* Costo) As Total FROM Insumos "
            Instruccion = Instruccion & " WHERE  Inventario>0 And Costo>0"
            Fun_Cargar_Dato_Unico(Txt_Costo, "Datos", "0")

            Comando.Dispose()
            Insumos.Columns(2).Visible = False
            Insumos.Columns(3).Visible = False
            Insumos.Columns(4).Visible = False
            ' Sets a fixed width for the stock column, where Buscar_Informacion calls
            ' AutoResizeColumns instead.
            Insumos.Columns("Inventario").Width = "70"
            Insumos.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

            If Not Insumos Is Nothing Then
                For Each fila As DataGridViewRow In Insumos.Rows
                    fila.HeaderCell.Value = (fila.Index + 1).ToString()
                Next
            End If
        Catch ex As Exception
            Lector.Close()
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Works stock back from today's value to the picked date by undoing movements and recipe-based
    ''' consumption since then. It runs only when the picked day differs from today, compared at day
    ''' precision.
    ''' </summary>
    Private Sub Calcular_Inventario()
        If CDate(Format(Mtp_Fecha.SelectionStart, "dd/MM/yyyy")) <> CDate(Format(Now, "dd/MM/yyyy")) Then
            For Each fila As DataGridViewRow In Insumos.Rows
                Dim Producto As String = fila.Cells(0).Value
                Dim Insumo As String
                Dim Cantidad As Integer
                Dim Ventas As Integer = 0
                Dim Total_Movimientos As Integer = 0
                ' Matches the supply name against column 1 (Insumo) of the assignments and takes
                ' column 0 (the product), so Ventas becomes the total of this supply consumed by
                ' all products sold in the range.
                For Each rw As DataGridViewRow In Asignados.Rows
                    If Producto = rw.Cells(1).Value Then
                        Insumo = rw.Cells(0).Value
                        Cantidad = rw.Cells(2).Value
                        For Each ro As DataGridViewRow In Historial.Rows
                            If Insumo = ro.Cells(0).Value Then
                                ' For example, if a product that uses 3 units of this supply sold
                                ' 4 units, Ventas grows by 12.
                                Ventas = Ventas + (ro.Cells(1).Value * Cantidad)
                            End If
                        Next
                    End If
inta:            Next
                For Each ra As DataGridViewRow In Movimientos.Rows
                    If Producto = ra.Cells(0).Value Then
                        Total_Movimientos = ra.Cells(1).Value
                        ' Stops at the first matching movement row, so the remaining
                        ' movement rows are skipped.
                        ' Total_Movimientos is overwritten, not accumulated.
                        Exit For
                    End If
                Next
                fila.Cells(2).Value = Total_Movimientos
                fila.Cells(3).Value = Ventas
                fila.Cells(4).Value = Total_Movimientos - Ventas
                ' Stock at the picked date is the current stock minus the net change. For example,
                ' stock 50, movements 10 and Ventas 12 give Cantidad -2, and the displayed stock
                ' becomes 50 + 2 = 52.
                fila.Cells(1).Value += ((Total_Movimientos - Ventas) * -1)
            Next
        End If

    End Sub

    Private Sub Calcular_Costo_Inventario_Click(sender As Object, e As EventArgs) Handles Calcular_Costo_Inventario.Click
    End Sub

    ''' <summary>
    ''' Adds up the cost of the month's damages shown in Daños by looking up each supply's cost.
    ''' Quantities there are negative, so the total is negative or zero. A failing lookup shows its
    ''' exception and moves on to the next row.
    ''' </summary>
    Private Sub Calcular_Costos()
        Dim Producto As String
        Dim Cantidad As Integer = 0
        ' Costo is an Integer, so a fractional cost read from the database is rounded when
        ' assigned.
        Dim Costo As Integer = 0
        Dim Total As Integer = 0

        ' Shows $0 before the loop, so an empty Daños grid still displays a formatted zero.
        Txt_Daños.Text = Format(CDec(Total), "$#,##0")
        For Each row As DataGridViewRow In Daños.Rows
            Producto = row.Cells(0).Value
            Cantidad = row.Cells(1).Value
            Costo = 0
            Try
                'Consulta para calcular costos

                Comando.CommandType = CommandType.Text
                Comando.Connection = Conexion_Datos
                Instruccion = "SELECT Costo FROM Insumos WHERE Insumo = @Insumo"
                Comando.CommandText = Instruccion
                Comando.Parameters.Clear()
                Comando.Parameters.AddWithValue("@Insumo", Producto)
                ' Lector ends holding the last non-null cost read, or 0 if the supply is not
                ' found. It is closed before the next row reuses the shared Comando.
                Lector = Comando.ExecuteReader()
                If Lector.HasRows Then
                    Do While Lector.Read
                        If Not IsDBNull(Lector.GetValue(0)) Then
                            Costo = Lector.GetValue(0)
                        End If
                    Loop
                End If
                Lector.Close()

                ' For example, a damage of -3 units at cost 1200 adds -3600 to the running total,
                ' which is reformatted as currency on each pass.
                Total += Cantidad * Costo
                Txt_Daños.Text = Total
                If Txt_Daños.Text = "" Then
                    Txt_Daños.Text = 0
                End If
                Txt_Daños.Text = Format(CDec(Txt_Daños.Text), "$#,##0")
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        Next

    End Sub

    Private Sub Historial_Click(sender As Object, e As EventArgs) Handles Historial_Insumo.Click
        ' Hands the selected supply, its displayed stock and the picked date to
        ' FrmHistorial_Insumos through the shared Respuesta slots. They are cleared again once the
        ' modal dialog closes.
        Respuesta(1) = Me.Insumos.Rows(Me.Insumos.CurrentRow.Index).Cells("Producto").Value
        Respuesta(2) = Me.Insumos.Rows(Me.Insumos.CurrentRow.Index).Cells("Inventario").Value
        Respuesta(3) = Me.Mtp_Fecha.SelectionStart
        FrmHistorial_Insumos.ShowDialog()
        Respuesta(1) = Nothing
        Respuesta(2) = Nothing
        Respuesta(3) = Nothing
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' Clearing Respuesta(0) keeps the version-check result from carrying into the next form
        ' that reads it.
        Respuesta(0) = Nothing
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub Dep_Click(sender As Object, e As EventArgs) Handles Dep.Click
        Dim Producto As String
        Dim Cantidad As Integer

        For Each row As DataGridViewRow In Insumos.Rows
            Producto = row.Cells("Inventario").Value
            Cantidad = row.Cells("Cantidad").Value

            Comando.CommandType = CommandType.Text
            Comando.Connection = Conexion_Datos
            Instruccion = "UPDATE Insumos SET "
            Instruccion &= "Inventario =" & Cantidad & " "
            Instruccion &= "WHERE Insumo = @Insumo"
            Comando.CommandText = Instruccion
            Comando.Parameters.Clear()
            Comando.Parameters.AddWithValue("@Insumo", Producto)
            Comando.ExecuteNonQuery()

        Next

    End Sub

    ''' <summary>
    ''' Ends every running process named EXCEL, not only instances started by this form. If one
    ''' cannot be killed, the loop stops there.
    ''' </summary>
    Private Sub Cerrar_Procesos()
        For Each Proceso As Process In Process.GetProcessesByName("EXCEL")
            If Proceso IsNot Nothing Then
                If Proceso.ProcessName.ToString = "EXCEL" Then
                    Try
                        Proceso.Kill()
                    Catch ex As Exception
                        Exit For
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The chosen folder is where Crear_Click and Crear_Planilla_Inventario save their workbooks.
    ''' </summary>
    Private Sub Examinar_Click(sender As Object, e As EventArgs) Handles Examinar.Click
        Dim dialogo As New FolderBrowserDialog
        Dim Ruta As String
        If dialogo.ShowDialog = DialogResult.OK Then
            Ruta = dialogo.SelectedPath
            Me.Txt_Ruta_Carpeta.Text = Ruta
        End If
    End Sub

    ''' <summary>
    ''' The chosen file is the count sheet that Cargar_Click reads back.
    ''' </summary>
    Private Sub Examinar_Planilla_Click(sender As Object, e As EventArgs) Handles Examinar_Planilla.Click
        Dim dialogo As New OpenFileDialog
        Dim Ruta As String
        If dialogo.ShowDialog() = DialogResult.OK Then
            Ruta = dialogo.FileName
            Me.Txt_Ruta_Archivo.Text = Ruta
        End If
    End Sub

    ''' <summary>
    ''' Reads a whole worksheet through OLE DB rather than Excel interop, binding the first table of
    ''' the result to dv. With the default header handling, the sheet's first row becomes the column
    ''' names, which Cargar_Click relies on for "Producto" and "Fisico". A missing file or a
    ''' provider error only shows a message.
    ''' </summary>
    Private Sub loadRange(ByVal sFileName As String, ByVal sSheetName As String, ByVal dv As DataGridView)
        Try
            If File.Exists(sFileName) Then
                Dim conString As String = _
                    "provider=Microsoft.Jet.OLEDB.4.0; " & _
                    "data source=" & sFileName & "; " & _
                    "Extended Properties=Excel 8.0;"
                ' Only the .xlsx extension switches to the ACE 12.0 provider; any other extension
                ' is read with Jet 4.0 as an Excel 8.0 file.
                If Path.GetExtension(sFileName).ToLower() = ".xlsx" Then
                    conString = _
                        "provider=Microsoft.ACE.OLEDB.12.0; " & _
                        "data source=" & sFileName & "; " & _
                        "Extended Properties=Excel 12.0 Xml;"
                End If
                Dim connection As New OleDb.OleDbConnection(conString)
                Dim SelectString As String = _
                    "select * from " & _
                    "[" & sSheetName & "$]"
                Dim da As New OleDb.OleDbDataAdapter(SelectString, connection)
                Dim ds As New DataSet
                da.Fill(ds)
                connection.Close()
                dv.DataSource = ds
                dv.DataMember = ds.Tables(0).TableName
            Else
                MsgBox("No se ha encontrado el archivo: " & sFileName, MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a protected workbook listing a slice of the supplies grid, with an editable Fisico
    ''' column for the physical count. Both numbers must parse and be positive, a folder must be
    ''' chosen, and the grid must not be empty.
    ''' </summary>
    Private Sub Crear_Click(sender As Object, e As EventArgs) Handles Crear.Click
        Dim Inicial As Integer
        Dim Cantidad As Integer
        If Not Integer.TryParse(Txt_Inicial.Text, Inicial) OrElse Not Integer.TryParse(Txt_Cantidad.Text, Cantidad) Then
            MsgBox("Ingrese valores numericos validos en Inicial y Cantidad antes de crear la plantilla.", MsgBoxStyle.Information, Nombre_Empresa)
            Exit Sub
        End If

        If Txt_Ruta_Carpeta.Text <> "" And Inicial > 0 And Cantidad > 0 Then
            If Insumos.Rows.Count > 0 Then
                Dim ExcelApp As Excel.Application = New Excel.Application
                Dim Workbook As Excel.Workbook
                Dim Worksheet As Excel.Worksheet
                ' Naming the file after Inicial lets several slices of the list be saved side by
                ' side in one folder.
                Dim Ruta As String = Txt_Ruta_Carpeta.Text & "\" & "Inventario - " & Inicial & ".xlsx"
                ProgressBar1.Value = 0
                Try
                    ExcelApp.Visible = False
                    ExcelApp.EnableEvents = False
                    ExcelApp.DisplayAlerts = False
                    Workbook = ExcelApp.Workbooks.Add
                    Worksheet = CType(Workbook.ActiveSheet, Excel.Worksheet)
                    Dim Formula As String
                    Dim Columna As Integer
                    Dim i As Integer

                    ' Rows are taken from grid index Inicial - 1 through Inicial + Cantidad - 2,
                    ' that is Cantidad rows starting at 1-based position Inicial. For example,
                    ' Inicial 5 and Cantidad 10 write grid rows 4 to 13 into sheet rows 2 to 11. A
                    ' range past the end of the grid throws and lands in the Catch.
                    Dim Total As Integer = Inicial + Cantidad
                    ' These two headers are the column names Cargar_Click looks up after loadRange
                    ' reads the sheet back.
                    Worksheet.Cells.Item(1, 1) = "Producto"
                    Worksheet.Cells.Item(1, 2) = "Fisico"

                    ProgressBar1.Maximum = Total - 2
                    i = 0
                    For y = Inicial - 1 To Total - 2
                        Worksheet.Cells.Item(i + 2, 1) = Insumos.Rows(y).Cells(0).Value.ToString
                        i = i + 1
                        ProgressBar1.Increment(1)
                    Next

                    Worksheet.Rows(1).Font.Bold = 1
                    Worksheet.Rows(1).HorizontalAlignment = 3
                    Worksheet.Columns.AutoFit()
                    ' Columna is Cantidad + 2, so validation spans B2 to B(Cantidad + 2) and
                    ' allows only decimals greater than or equal to zero in the count column.
                    Columna = Cantidad + 2
                    Formula = "B" & Columna
                    With Worksheet
                        .Range("B2", .Range(Formula).End(Excel.XlDirection.xlDown)).Locked = False
                        .Range("B2", .Range(Formula)).Validation.Add(Excel.XlDVType.xlValidateDecimal, Excel.XlDVAlertStyle.xlValidAlertStop, Excel.XlFormatConditionOperator.xlGreaterEqual, "0")
                        ' Borders start from the header cells A1 to the last filled header to the
                        ' right and extend down the filled rows.
                        Formula = .Range("A1", .Range("A1").End(Excel.XlDirection.xlToRight)).Address
                        .Range(Formula, .Range(Formula).End(Excel.XlDirection.xlDown)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    End With
                    ' UserInterfaceOnly protection lets code keep writing while the user can edit
                    ' only the cells unlocked in column B.
                    Worksheet.Protect("callavia19", UserInterfaceOnly:=True)
                    Workbook.SaveAs(Ruta)
                    ExcelApp.Quit()
                    Worksheet = Nothing
                    Workbook = Nothing
                    ExcelApp = Nothing
                    MsgBox("Planilla de inventario creada con Exito", MsgBoxStyle.Information, Nombre_Empresa)
                Catch ex As Exception
                    ' On failure the hidden Excel instance is quit so it does not linger in the
                    ' background.
                    If ExcelApp IsNot Nothing Then ExcelApp.Quit()
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Error al exportar a Excel")
                End Try
            Else
                MsgBox("No hay informacion para generar la planilla", MsgBoxStyle.Critical, Nombre_Empresa)
                Exit Sub
            End If
        Else
            MsgBox("Falta informacion para la creacion de la planilla", MsgBoxStyle.Critical, Nombre_Empresa)
        End If
    End Sub

    ''' <summary>
    ''' Imports a filled count sheet. For each counted supply it compares the count plus the Mesa
    ''' quantity with stored stock, logs the difference as an adjustment movement and overwrites the
    ''' stored stock. The grids are then reloaded through Buscar_Informacion_Sin_Historial.
    ''' </summary>
    Private Sub Cargar_Click(sender As Object, e As EventArgs) Handles Cargar.Click
        If Txt_Ruta_Archivo.Text <> "" Then
            ' Ends all Excel processes first, so the file is not held open by another instance
            ' when it is opened and then read through OLE DB.
            Cerrar_Procesos()
            Dim Excel As Excel.Application = New Excel.Application
            Dim Ruta As String = Txt_Ruta_Archivo.Text
            Dim Hoja As String
            Dim Fecha As Date
            Dim Hora As Date

            Dim strValorInsumo As String
            Dim strInsumo As String
            Dim strFisico As String
            Dim strAjuste As String
            Dim intCantidadFilas As Integer
            ProgressBar1.Value = 0
            Try
                Excel.Visible = False
                Excel.EnableEvents = False
                Excel.DisplayAlerts = False
                Dim Workbook As Excel.Workbook = Excel.Workbooks.Open(Ruta)
                Dim Worksheet As Excel.Worksheet = Workbook.Sheets(1)
                Hoja = Worksheet.Name
                Worksheet.Protect(UserInterfaceOnly:=False)
                ' The data comes from the OLE DB read into the Fisico grid, not from the interop
                ' workbook, which is closed unsaved right after.
                loadRange(Ruta, Hoja, Fisico)
                loadRange(Ruta, Hoja, Fisico)
                Workbook.Close(SaveChanges:=False)
                Excel.Quit()
                Excel = Nothing

                'buscar fecha presente
                Fecha = Now.ToShortDateString
                Hora = Now.ToShortTimeString
                'cargar principal de inventarios
                'calcular cantidad de celdas para intervalo en barra
                intCantidadFilas = Fisico.RowCount
                Dim Entradas As Integer = 0
                Dim Danos As Integer = 0
                ProgressBar1.Maximum = intCantidadFilas
                For Each Fila As DataGridViewRow In Fisico.Rows
                    With Fila
                        strInsumo = .Cells("Producto").Value
                        ' Blank count cells come back as DBNull, so uncounted supplies are skipped
                        ' and their stock is left untouched.
                        If Not IsDBNull(.Cells("Fisico").Value) Then
                            strFisico = .Cells("Fisico").Value
                            'carga conclusion 

                            Comando.Connection = Conexion_Datos
                            Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = @Insumo"
                            Comando.CommandText = Instruccion
                            Comando.Parameters.Clear()
                            Comando.Parameters.AddWithValue("@Insumo", strInsumo)
                            ' Reset per row, so a supply missing from Insumos leaves it Nothing,
                            ' and the check before the insert then skips that row.
                            strValorInsumo = Nothing
                            Lector = Comando.ExecuteReader()
                            If Lector.HasRows Then
                                Do While Lector.Read
                                    strValorInsumo = Lector.GetValue(0)
                                Loop
                            End If
                            Lector.Close()

                            ' SUM over no matching rows yields a single NULL; assigning that
                            ' DBNull to the string throws, which the Catch turns into 0.
                            Instruccion = "SELECT SUM(Cantidad) as Ajuste FROM Mesa WHERE Producto = @Producto"
                            Comando.CommandText = Instruccion
                            Comando.Parameters.Clear()
                            Comando.Parameters.AddWithValue("@Producto", strInsumo)
                            Lector = Comando.ExecuteReader()
                            If Lector.HasRows Then
                                Do While Lector.Read
                                    Try
                                        strAjuste = Lector.GetValue(0)
                                    Catch ex As Exception
                                        strAjuste = 0
                                    End Try
                                Loop
                            End If
                            Lector.Close()

                            ' For example, a count of 18 plus a Mesa quantity of 2 gives 20.
                            ' Against stored stock 25 the difference is -5, which is logged as
                            ' Ajuste-Daño, and stock becomes 20.
                            strFisico = CDbl(strFisico) + CDbl(strAjuste)
                            Dim ajusteInsumos As String
                            ajusteInsumos = strFisico - strValorInsumo
                            If strValorInsumo IsNot Nothing AndAlso ajusteInsumos <> 0 Then
                                Dim strTipo As String
                                ' A positive difference is recorded as an entry and a negative one
                                ' as Ajuste-Daño. Entradas and Danos add up quantities, not row
                                ' counts, so Danos ends negative.
                                If ajusteInsumos > 0 Then
                                    strTipo = "Ajuste-Entrada"
                                    Entradas = Entradas + ajusteInsumos
                                Else
                                    strTipo = "Ajuste-Daño"
                                    Danos = Danos + ajusteInsumos
                                End If

                                Comando.CommandType = CommandType.Text
                                Comando.Connection = Conexion_Registros
                                ' The movement goes to Conexion_Registros, where the Movimientos
                                ' and Daños queries read it. Negative Ajuste-Daño rows therefore
                                ' show up in that month's damages.
                                Instruccion = "INSERT INTO Movimientos_Inventario (Insumo, Fecha, Cantidad, Tipo, Hora, Usuario)"
                                Instruccion = Instruccion & " VALUES (@Insumo, @Fecha, @Cantidad, @Tipo, @Hora, @Usuario)"
                                Comando.CommandText = Instruccion
                                Comando.Parameters.Clear()
                                Comando.Parameters.AddWithValue("@Insumo", strInsumo)
                                Comando.Parameters.AddWithValue("@Fecha", CStr(Fecha))
                                Comando.Parameters.AddWithValue("@Cantidad", ajusteInsumos)
                                Comando.Parameters.AddWithValue("@Tipo", strTipo)
                                Comando.Parameters.AddWithValue("@Hora", CStr(Hora))
                                Comando.Parameters.AddWithValue("@Usuario", Usuario)
                                Comando.ExecuteNonQuery()

                                ' Stored stock is overwritten with the adjusted count only after
                                ' the movement row has been inserted.
                                Comando.Connection = Conexion_Datos
                                Instruccion = "UPDATE Insumos SET "
                                Instruccion = Instruccion & "Inventario = @Inventario "
                                Instruccion = Instruccion & "WHERE Insumo = @Insumo "
                                Comando.CommandText = Instruccion
                                Comando.Parameters.Clear()
                                Comando.Parameters.AddWithValue("@Inventario", strFisico)
                                Comando.Parameters.AddWithValue("@Insumo", strInsumo)
                                Comando.ExecuteNonQuery()
                            End If
                        End If
                        ProgressBar1.Increment(1)
                    End With

                Next
                Buscar_Informacion_Sin_Historial()
                MsgBox("Actualizacion de inventario con Exito, se realizaron " & Entradas & " Entradas  " & Danos & " Daños", MsgBoxStyle.Information, Nombre_Empresa)
            Catch ex As Exception
                If Excel IsNot Nothing Then Excel.Quit()
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error al exportar a Excel")
            End Try
        Else
            MsgBox("Falta seleccionar la ruta del archivo", MsgBoxStyle.Critical, Nombre_Empresa)
        End If
    End Sub

    Private Sub Verificar_Click(sender As Object, e As EventArgs) Handles Imprimir.Click
        Crear_Planilla_Inventario()
    End Sub


    ''' <summary>
    ''' Fills a copy of the template at Ruta\Config\Planilla Completa.xlsx with a slice of supply
    ''' names on its first two sheets. The copy is saved in the chosen folder under the company
    ''' name, overwriting any earlier copy.
    ''' </summary>
    Private Sub Crear_Planilla_Inventario()
        If Txt_Ruta_Carpeta.Text <> "" Then
            Cerrar_Procesos()

            Dim ExcelApp As Excel.Application = New Excel.Application
            Dim Workbook As Excel.Workbook
            Dim Worksheet As Excel.Worksheet
            Dim Hojas As Integer = 0
            Dim Columna As Integer = 0 'Columna maxima A En adelante
            Dim Inicial As Integer
            Dim Cantidad As Integer
            If Not Integer.TryParse(Txt_Inicial.Text, Inicial) OrElse Not Integer.TryParse(Txt_Cantidad.Text, Cantidad) Then
                ' The Excel instance is already started at this point, so it is quit before
                ' leaving on invalid input.
                ExcelApp.Quit()
                MsgBox("Ingrese valores numericos validos en Inicial y Cantidad antes de crear la plantilla.", MsgBoxStyle.Information, Nombre_Empresa)
                Exit Sub
            End If
            Dim RutaOriginal As String = Ruta & "\Config\Planilla Completa.xlsx"
            Dim RutaDocumento As String = Txt_Ruta_Carpeta.Text & "\Planilla " & Nombre_Empresa & ".xlsx"
            If File.Exists(RutaOriginal) Then
                File.Copy(RutaOriginal, RutaDocumento, overwrite:=True)
                If Not File.Exists(RutaOriginal) Then
                    Throw New System.NullReferenceException("Problema")
                End If
            End If
            ProgressBar1.Value = 0
            Try
                ExcelApp.Visible = False
                ExcelApp.EnableEvents = False
                ExcelApp.DisplayAlerts = False
                Workbook = ExcelApp.Workbooks.Open(RutaDocumento)
                ' Cantidad above 45 ends here without saving, after closing the Excel instance
                ' opened above.
                If Cantidad > 45 Then
                    Workbook.Close(SaveChanges:=False)
                    ExcelApp.Quit()
                    Exit Sub
                End If
                ' With Inicial 1 and Cantidad 3, grid rows 0 to 2 go to sheet rows 6, 7 and 8 on
                ' each of the two sheets.
                Dim Final As Integer = Inicial + Cantidad
                ProgressBar1.Maximum = Final - 2
                For Hojas = 1 To 2
                    Worksheet = CType(Workbook.Sheets(Hojas), Excel.Worksheet)
                    Dim Hoja As String = Worksheet.Name
                    ' Despite its name, Columna is the sheet row; starting at 4 puts the first
                    ' name in row 6, below the template's header area.
                    Columna = 4 'Aumentamos una columna
                    For y = Inicial - 1 To Final - 2
                        Worksheet.Cells.Item(Columna + 2, 1) = Insumos.Rows(y).Cells(0).Value.ToString
                        Columna = Columna + 1
                        ProgressBar1.Increment(1)
                    Next
                    Worksheet.Pictures.Insert(Ruta_Imagen).Select
                    ' Passing -1 for width and height keeps the picture's own size, placed at the
                    ' top-left corner of cell A1.
                    Worksheet.Shapes.AddPicture(Ruta_Imagen, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue, Worksheet.Cells.Item(1, 1).Left, Worksheet.Cells.Item(1, 1).Top, -1, -1)
                    Worksheet.Protect("callavia19", UserInterfaceOnly:=True)

                Next Hojas
                ' Saves over the copied file at the same path, after both sheets have been filled
                ' and protected.
                Workbook.SaveAs(RutaDocumento)
                ExcelApp.Quit()
                Worksheet = Nothing
                Workbook = Nothing
                ExcelApp = Nothing
                MsgBox("Planilla de inventario creada con Exito", MsgBoxStyle.Information, Nombre_Empresa)
            Catch ex As Exception
                If ExcelApp IsNot Nothing Then ExcelApp.Quit()
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error al exportar a Excel")
            End Try
        Else
            MsgBox("Falta seleccionar la ruta del archivo", MsgBoxStyle.Critical, Nombre_Empresa)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Txt_Cantidad and Txt_Inicial each have two KeyPress handlers, this one and
    ''' Solo_Numeros_Textos_KeyPress, so both shared helpers run on every key press.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress, Txt_Inicial.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Producto_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Producto.KeyDown
        If e.KeyCode = Keys.Enter Then System.Windows.Forms.SendKeys.Send("{TAB}")
    End Sub

    Private Sub Cmb_Producto_Leave(sender As Object, e As EventArgs) Handles Cmb_Producto.Leave
        ' Text typed into the combo that matches no list item is rejected, cleared and given focus
        ' again; an empty combo is accepted.
        If Cmb_Producto.SelectedIndex = -1 And Cmb_Producto.Text <> "" Then
            MsgBox("Selecione una opcion valida", MsgBoxStyle.Information, Nombre_Empresa)
            Cmb_Producto.ResetText()
            Cmb_Producto.Focus()
            GoTo out
        Else
            If Cmb_Producto.Text = "" Then GoTo out
        End If
out:
    End Sub

    Private Sub Solo_Numeros_Textos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress, Txt_Inicial.KeyPress
        Fun_Solo_Numeros(sender, e)
    End Sub

    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Costo.TextChanged
        ' Reapplies the "$0" currency format each time the cost total changes.
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub
End Class
