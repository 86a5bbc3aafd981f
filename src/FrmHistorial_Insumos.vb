' Shows, for one date, how a chosen supply or packaging item was used and reconstructs its stock
' at the start of that day. LlenarGrid lists each product that uses the item with its per-unit
' quantity, adds that day's non-annulled sales and the Ventas × Cantidad consumption, and totals
' the day's inventory movements in and out. Calcular_Inventario then works backward from an ending
' stock to a starting stock. Confirmar starts at today, and each Anterior click steps one day
' back, taking the previous result as the new ending stock. Every query is passed through the
' shared Instruccion text, which must be set before each loader call.
Option Compare Text

Public Class FrmHistorial_Insumos
    ''' <summary>
    ''' Date of the day being shown. It is assigned from a short date string, so it holds no time of
    ''' day.
    ''' </summary>
    Dim Fecha As Date
    ''' <summary>
    ''' Supply name captured by LlenarGrid and reused by Calcular_Inventario's stock query.
    ''' </summary>
    Dim Insumo As String

    Public Sub New()
        InitializeComponent()
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'COLOR
        Cerrar.ForeColor = Variables_Generales.Color_Label
        Cerrar.BackColor = Variables_Generales.Color_Form
        Confirmar.ForeColor = Variables_Generales.Color_Label
        Confirmar.BackColor = Variables_Generales.Color_Form
        Anterior.ForeColor = Variables_Generales.Color_Label
        Anterior.BackColor = Variables_Generales.Color_Form

        Label1.BackColor = Variables_Generales.Color_Form
        Label2.BackColor = Variables_Generales.Color_Form
        Label3.BackColor = Variables_Generales.Color_Form
        Label4.BackColor = Variables_Generales.Color_Form
        Label5.BackColor = Variables_Generales.Color_Form
        Label6.BackColor = Variables_Generales.Color_Form
        Label7.BackColor = Variables_Generales.Color_Form
        Label8.BackColor = Variables_Generales.Color_Form
        Label1.ForeColor = Variables_Generales.Color_Label
        Label2.ForeColor = Variables_Generales.Color_Label
        Label3.ForeColor = Variables_Generales.Color_Label
        Label4.ForeColor = Variables_Generales.Color_Label
        Label5.ForeColor = Variables_Generales.Color_Label
        Label6.ForeColor = Variables_Generales.Color_Label
        Label7.ForeColor = Variables_Generales.Color_Label
        Label8.ForeColor = Variables_Generales.Color_Label


        Cmb_Tipo.Items.Add("Insumo")
        ' The Empaque option is offered only when Modo_App is 0.
        If Modo_App = 0 Then
            Cmb_Tipo.Items.Add("Empaque")
            Cmb_Tipo.Enabled = True
        End If
        Cmb_Tipo.Text = "Insumo"


        Instruccion = "SELECT Insumo FROM Insumos"
        Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")
        ' FrmInventario hands over the selected supply in Respuesta(1).
        If Respuesta(1) IsNot Nothing Then Cmb_Insumo.Text = Respuesta(1).ToString

        ' Sets the starting day to today before any history is shown.
        Fecha = Now.ToShortDateString
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        ' Each confirmation restarts the backward walk from today, whatever day was on screen.
        Fecha = Now.ToShortDateString
        Dtp_Fecha.Value = Fecha
        LlenarGrid()
        Anterior.Visible = True
    End Sub

    ''' <summary>
    ''' Does nothing unless both the type and the supply are chosen. Otherwise it rebuilds the grid,
    ''' fills the totals boxes and then recalculates stock from them.
    ''' </summary>
    Private Sub LlenarGrid()
        Dim Producto As String
        Dim Consumo As Integer = 0
        Dim Tipo As String
        Tipo = Cmb_Tipo.Text
        Insumo = Cmb_Insumo.Text
        If Tipo <> "" And Insumo <> "" Then
            ' Clearing the columns and unbinding the grid stops the Ventas and Consumo columns
            ' from piling up across reloads.
            Historial.Columns.Clear()
            Historial.DataSource = Nothing
            If Tipo = "Insumo" Then
                Instruccion = "SELECT Producto, Cantidad "
                Instruccion = Instruccion + " FROM Insumos_Asignados "
                Instruccion = Instruccion + " WHERE  Insumo='" & Replace(Insumo, "'", "''") & "'"
                Fun_Cargar_Tabla(Historial, "Datos")
                Historial.Sort(Historial.Columns("Producto"), System.ComponentModel.ListSortDirection.Ascending)


                ' These unbound columns are filled row by row below, after the query columns
                ' Producto and Cantidad.
                Historial.Columns.Add("Ventas", "Ventas")
                Historial.Columns.Add("Consumo", "Consumo")
                For Each Fila As DataGridViewRow In Historial.Rows
                    Producto = Fila.Cells("Producto").Value
                    Instruccion = "SELECT SUM(Cantidad) FROM INGRESOS"
                    Instruccion = Instruccion + " WHERE  Fecha = @FechaInicio AND Estado <> 'Anulada' AND Producto='" & Replace(Producto, "'", "''") & "'"
                    ' SUM returns NULL when the product had no matching sales that day. The empty
                    ' text then leads to a 0 in Ventas and adds nothing to the total.
                    If Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString <> "" Then
                        Fila.Cells("Ventas").Value = Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString
                        ' Consumption is units sold times the per-unit quantity, so 4 sales × 2
                        ' per unit gives 8, which is also added to the running Consumo total.
                        Fila.Cells("Consumo").Value = Fila.Cells("Ventas").Value * Fila.Cells("Cantidad").Value

                        Consumo = Consumo + Fila.Cells("Ventas").Value * Fila.Cells("Cantidad").Value
                    Else
                        Fila.Cells("Ventas").Value = 0
                    End If
                Next
            Else
                If Tipo = "Empaque" Then
                    Instruccion = "SELECT Item, Cantidad "
                    Instruccion = Instruccion + " FROM Configuracion_Inventario "
                    Instruccion = Instruccion + " WHERE  Insumo='" & Replace(Insumo, "'", "''") & "'"
                    Instruccion = Instruccion + " ORDER BY Insumo ASC"
                    Fun_Cargar_Tabla(Historial, "Datos")

                    Historial.Columns.Add("Ventas", "Ventas")
                    Historial.Columns.Add("Consumo", "Consumo")
                    For Each Fila As DataGridViewRow In Historial.Rows
                        Producto = Fila.Cells("Item").Value
                        Instruccion = "SELECT SUM(Cantidad) FROM INGRESOS"
                        ' For packaging, only sales whose Nota is Llevar or Domicilio count toward
                        ' consumption.
                        Instruccion = Instruccion + " WHERE  Fecha = @FechaInicio AND Estado <> 'Anulada' AND Producto='" & Replace(Producto, "'", "''") & "' AND (Nota='Llevar' OR Nota='Domicilio')"
                        If Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString <> "" Then
                            Fila.Cells("Ventas").Value = Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString
                            Fila.Cells("Consumo").Value = Fila.Cells("Ventas").Value * Fila.Cells("Cantidad").Value

                            Consumo = Consumo + Fila.Cells("Ventas").Value * Fila.Cells("Cantidad").Value
                        Else
                            Fila.Cells("Ventas").Value = 0
                        End If
                    Next
                End If
            End If

            'ENTRADAS 
            Instruccion = "SELECT SUM(Cantidad) FROM  Movimientos_Inventario WHERE Fecha = @FechaInicio AND Cantidad>0 "
            Instruccion = Instruccion + " AND Insumo='" & Replace(Insumo, "'", "''") & "'"
            ' Movements with a positive Cantidad are entries. A NULL sum, meaning no entries that
            ' day, shows as 0.
            If Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString <> "" Then
                Txt_Entradas.Text = Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString
            Else
                Txt_Entradas.Text = 0
            End If

            'SALIDAS 
            Instruccion = "SELECT SUM(Cantidad) FROM  Movimientos_Inventario WHERE Fecha = @FechaInicio AND Cantidad<0 "
            Instruccion = Instruccion + " AND Insumo='" & Replace(Insumo, "'", "''") & "'"
            ' Movements with a negative Cantidad are exits, so this total is zero or negative.
            If Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString <> "" Then
                Txt_Salidas.Text = Fun_Consulta_Fecha("Registros", Fecha).Rows(0).Item(0).ToString
            Else
                Txt_Salidas.Text = 0
            End If

            'Consumo
            Txt_Consumo.Text = Consumo

            Historial.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            Historial.AutoResizeColumns()

            ' Must run last because it reads the three totals just written to the text boxes.
            Calcular_Inventario()
        End If
    End Sub

    Private Sub Cmb_Tipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        ' Despite its name, this handler runs when the combo loses focus. Text typed that matches
        ' no list entry is rejected and cleared.
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Debes seleccionar una opcion valida", 64, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
            Exit Sub
        Else
            ' Insumo lists every supply. Any other choice lists only supplies whose names begin
            ' with Empaque.
            If Cmb_Tipo.Text = "Insumo" Then
                Instruccion = "SELECT Insumo FROM Insumos"
                Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")
            Else
                Instruccion = "SELECT Insumo FROM Insumos"
                Instruccion = Instruccion + " WHERE  Insumo LIKE 'Empaque%' "
                Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starting stock is ending stock + Consumos − Salidas − Entradas. For example, an ending stock
    ''' of 50 with 12 consumed, Salidas −3 and Entradas 20 gives 50 + 12 + 3 − 20 = 45. Text box
    ''' values are converted implicitly to Integer.
    ''' </summary>
    Private Sub Calcular_Inventario()
        Dim Inv_Inicial As Integer
        Dim Inv_Actual As Integer
        Dim Entradas As Integer = Txt_Entradas.Text
        Dim Salidas As Integer = Txt_Salidas.Text
        Dim Consumos As Integer = Txt_Consumo.Text

        ' Only for today is the ending stock read from Insumos.Inventario, so stepping back needs
        ' Confirmar (or another path through today) first.
        If Fecha = Now.ToShortDateString Then
            Instruccion = "SELECT Inventario FROM Insumos"
            Instruccion = Instruccion + " WHERE  Insumo ='" & Replace(Insumo, "'", "''") & "'"
            Inv_Actual = Fun_Cargar_Variable_Unica("Datos").Rows(0).Item(0).ToString
            Txt_Inventario_Actual.Text = Inv_Actual
            Inv_Inicial = Inv_Actual + Consumos - Salidas - Entradas
            Txt_Inventario_Inicial.Text = Inv_Inicial
        Else
            ' For an earlier day, the starting stock shown for the following day serves as this
            ' day's ending stock. This chains each step back onto the last.
            Inv_Actual = Txt_Inventario_Inicial.Text
            Txt_Inventario_Actual.Text = Inv_Actual
            Inv_Inicial = Inv_Actual + Consumos - Salidas - Entradas
            Txt_Inventario_Inicial.Text = Inv_Inicial
        End If
    End Sub

    Private Sub Anterior_Click(sender As Object, e As EventArgs) Handles Anterior.Click
        ' Moves Fecha back one day and keeps it a date without a time.
        Fecha = DateAdd(DateInterval.Day, -1, Fecha).ToShortDateString()
        Dtp_Fecha.Value = Fecha
        LlenarGrid()
    End Sub
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Insumo.Leave
        Fun_Cmb_Leave(sender, e, "")
        ' Changing the supply resets to today and hides Anterior, so a backward chain never
        ' carries one supply's stock over to another.
        Fecha = Now.ToShortDateString
        Dtp_Fecha.Value = Fecha
        Anterior.Visible = False
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        ' The form is disposed right after closing.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Enter and arrow keys in the totals boxes and both combos are passed to the shared navigation
    ''' helpers.
    ''' </summary>
    Private Sub Boton_Enter(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Txt_Entradas.KeyPress, Txt_Salidas.KeyPress, Txt_Inventario_Actual.KeyPress, Txt_Consumo.KeyPress, Txt_Inventario_Inicial.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_Entradas.KeyDown, Txt_Salidas.KeyDown, Txt_Inventario_Actual.KeyDown, Txt_Consumo.KeyDown, Txt_Inventario_Inicial.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Insumo.KeyDown, Cmb_Tipo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
End Class
