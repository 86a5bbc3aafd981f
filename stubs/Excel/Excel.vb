' Stand-in for Microsoft.Office.Interop.Excel and Microsoft.Office.Core (Excel is a host program that
' can't be had here): a plain in-memory workbook with only the members Callavia calls. SaveAs writes a
' SQLite database, one table per worksheet (named as the sheet, columns from row 1's text, data from
' row 2 on), which the OleDb stand-in reads as an Excel file; Workbooks.Open reads such a file back.
Imports System.Data.SQLite

Namespace Global.Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum
End Namespace

Namespace Global.Microsoft.Office.Interop.Excel
    Public Enum XlDirection
        xlDown = -4121
        xlToLeft = -4159
        xlToRight = -4161
        xlUp = -4162
    End Enum

    Public Enum XlDVType
        xlValidateDecimal = 2
    End Enum

    Public Enum XlDVAlertStyle
        xlValidAlertStop = 1
    End Enum

    Public Enum XlFormatConditionOperator
        xlGreaterEqual = 7
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public Property EnableEvents As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks()

        ''' <summary>
        ''' Does nothing here; the real Quit closes the Excel process.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Add() As Workbook
            Dim libro As New Workbook()
            libro.Hojas.Add(New Worksheet("Hoja1"))
            Return libro
        End Function

        ' SQLite is a native library: it needs the OS's separator.
        Friend Shared Function Ruta_Local(ruta As String) As String
            If IO.Path.DirectorySeparatorChar = "/"c Then Return ruta.Replace("\"c, "/"c)
            Return ruta
        End Function

        Public Function Open(Filename As String) As Workbook
            Filename = Ruta_Local(Filename)
            ' A missing file raises FileNotFoundException here, whereas Excel's interop reports a
            ' COMException.
            If Not IO.File.Exists(Filename) Then Throw New IO.FileNotFoundException("No se encontró el archivo " & Filename, Filename)
            Dim libro As New Workbook()
            Using con As New SQLiteConnection(New SQLiteConnectionStringBuilder With {.DataSource = Filename}.ToString())
                con.Open()
                Dim tablas As New List(Of String)
                Using cmd As New SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table' ORDER BY rowid", con)
                    Using lector = cmd.ExecuteReader()
                        While lector.Read()
                            tablas.Add(lector.GetString(0))
                        End While
                    End Using
                End Using
                For Each tabla In tablas
                    Dim hoja As New Worksheet(tabla)
                    Using cmd As New SQLiteCommand("SELECT * FROM """ & tabla.Replace("""", """""") & """", con)
                        Using lector = cmd.ExecuteReader()
                            For c = 0 To lector.FieldCount - 1
                                hoja.Valor(1, c + 1) = lector.GetName(c)
                            Next
                            Dim fila = 2
                            While lector.Read()
                                For c = 0 To lector.FieldCount - 1
                                    If Not lector.IsDBNull(c) Then hoja.Valor(fila, c + 1) = lector.GetValue(c)
                                Next
                                fila += 1
                            End While
                        End Using
                    End Using
                    libro.Hojas.Add(hoja)
                Next
            End Using
            Return libro
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Hojas As New List(Of Worksheet)

        Public ReadOnly Property ActiveSheet As Object
            Get
                ' Always the first sheet, whereas in Excel it is whichever sheet is active.
                Return Hojas(0)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Hojas)
            End Get
        End Property

        Public Sub SaveAs(Filename As Object)
            Dim ruta = Workbooks.Ruta_Local(CStr(Filename))
            If IO.File.Exists(ruta) Then IO.File.Delete(ruta)
            Using con As New SQLiteConnection(New SQLiteConnectionStringBuilder With {.DataSource = ruta}.ToString())
                con.Open()
                Using tr = con.BeginTransaction()
                    For Each hoja In Hojas
                        Dim ultimaFila = 0, ultimaColumna = 0
                        For Each celda In hoja.Celdas.Keys
                            ultimaFila = Math.Max(ultimaFila, celda.Item1)
                            ultimaColumna = Math.Max(ultimaColumna, celda.Item2)
                        Next
                        If ultimaColumna = 0 Then ultimaColumna = 1
                        Dim nombres As New List(Of String)
                        For c = 1 To ultimaColumna
                            Dim nombre = Convert.ToString(hoja.Valor(1, c))
                            If nombre = "" OrElse nombres.Contains(nombre, StringComparer.OrdinalIgnoreCase) Then nombre = "F" & c
                            nombres.Add(nombre)
                        Next
                        Dim columnas = String.Join(", ", nombres.Select(Function(n) """" & n.Replace("""", """""") & """"))
                        Dim tabla = """" & hoja.Name.Replace("""", """""") & """"
                        Using cmd As New SQLiteCommand("CREATE TABLE " & tabla & " (" & columnas & ")", con, tr)
                            cmd.ExecuteNonQuery()
                        End Using
                        Dim marcadores = String.Join(", ", Enumerable.Range(1, ultimaColumna).Select(Function(c) "@p" & c))
                        For f = 2 To ultimaFila
                            Using cmd As New SQLiteCommand("INSERT INTO " & tabla & " (" & columnas & ") VALUES (" & marcadores & ")", con, tr)
                                For c = 1 To ultimaColumna
                                    Dim v = hoja.Valor(f, c)
                                    If TypeOf v Is Decimal Then v = CDbl(v)
                                    cmd.Parameters.AddWithValue("@p" & c, If(v Is Nothing, DBNull.Value, v))
                                Next
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                    Next
                    tr.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Empty here: SaveChanges is ignored and nothing is written, while Excel closes the
        ''' workbook and saves when SaveChanges is true.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly Hojas As List(Of Worksheet)

        Friend Sub New(hojas As List(Of Worksheet))
            Me.Hojas = hojas
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                ' Name lookup is case-sensitive here and a missing name throws
                ' InvalidOperationException; Excel matches sheet names without regard to case and
                ' reports a COMException.
                If TypeOf Index Is String Then Return Hojas.First(Function(h) h.Name = CStr(Index))
                Return Hojas(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public Property Name As String
        Friend ReadOnly Celdas As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Private _protegida As Boolean

        Friend Sub New(nombre As String)
            Name = nombre
        End Sub

        Friend Property Valor(fila As Integer, columna As Integer) As Object
            Get
                Dim v As Object = Nothing
                Celdas.TryGetValue(Tuple.Create(fila, columna), v)
                Return v
            End Get
            Set(value As Object)
                Dim clave = Tuple.Create(fila, columna)
                If value Is Nothing OrElse TypeOf value Is DBNull OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                    Celdas.Remove(clave)
                Else
                    Celdas(clave) = value
                End If
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Microsoft.Office.Interop.Excel.Range.MaxFilas, Microsoft.Office.Interop.Excel.Range.MaxColumnas)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, Microsoft.Office.Interop.Excel.Range.MaxFilas, Microsoft.Office.Interop.Excel.Range.MaxColumnas, porFilas:=True)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, Microsoft.Office.Interop.Excel.Range.MaxFilas, Microsoft.Office.Interop.Excel.Range.MaxColumnas, porColumnas:=True)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Microsoft.Office.Interop.Excel.Range
            Get
                Dim a = A_Rango(Cell1)
                If Cell2 Is Nothing Then Return a
                Dim b = A_Rango(Cell2)
                Return New Microsoft.Office.Interop.Excel.Range(Me, Math.Min(a.Fila1, b.Fila1), Math.Min(a.Columna1, b.Columna1), Math.Max(a.Fila2, b.Fila2), Math.Max(a.Columna2, b.Columna2))
            End Get
        End Property

        Private Function A_Rango(celda As Object) As Microsoft.Office.Interop.Excel.Range
            If TypeOf celda Is Microsoft.Office.Interop.Excel.Range Then Return celda
            Dim partes = CStr(celda).Replace("$", "").Split(":"c)
            Dim a = Microsoft.Office.Interop.Excel.Range.Leer_Celda(partes(0))
            Dim b = Microsoft.Office.Interop.Excel.Range.Leer_Celda(partes(partes.Length - 1))
            Return New Microsoft.Office.Interop.Excel.Range(Me, a.Item1, a.Item2, b.Item1, b.Item2)
        End Function

        Public ReadOnly Property Pictures As New Pictures()
        Public ReadOnly Property Shapes As New Shapes()

        ''' <summary>
        ''' Password and UserInterfaceOnly are ignored and the flag is never checked, so writes to
        ''' locked cells still succeed, unlike Excel, which refuses them on a protected sheet.
        ''' </summary>
        Public Sub Protect(Optional Password As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
            _protegida = True
        End Sub
    End Class

    Public Class Range
        Friend Const MaxFilas As Integer = 1048576
        Friend Const MaxColumnas As Integer = 16384
        Friend ReadOnly Hoja As Worksheet
        Friend ReadOnly Fila1, Columna1, Fila2, Columna2 As Integer
        Private ReadOnly PorFilas, PorColumnas As Boolean

        Friend Sub New(hoja As Worksheet, fila1 As Integer, columna1 As Integer, fila2 As Integer, columna2 As Integer, Optional porFilas As Boolean = False, Optional porColumnas As Boolean = False)
            Me.Hoja = hoja
            Me.Fila1 = fila1 : Me.Columna1 = columna1 : Me.Fila2 = fila2 : Me.Columna2 = columna2
            Me.PorFilas = porFilas : Me.PorColumnas = porColumnas
        End Sub

        Friend Shared Function Leer_Celda(texto As String) As Tuple(Of Integer, Integer)
            Dim columna = 0, i = 0
            While i < texto.Length AndAlso Char.IsLetter(texto(i))
                columna = columna * 26 + (AscW(Char.ToUpperInvariant(texto(i))) - 64)
                i += 1
            End While
            Return Tuple.Create(Integer.Parse(texto.Substring(i)), columna)
        End Function

        Private Shared Function Letras(columna As Integer) As String
            Dim s = ""
            While columna > 0
                s = ChrW(65 + (columna - 1) Mod 26) & s
                columna = (columna - 1) \ 26
            End While
            Return s
        End Function

        ' Item(fila, columna) is a cell counted from the range's corner; Item(n) alone is the n-th row
        ' of Rows, the n-th column of Columns, or the n-th cell otherwise.
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                If ColumnIndex Is Nothing Then
                    Dim n = CInt(RowIndex)
                    If PorFilas Then Return New Range(Hoja, Fila1 + n - 1, Columna1, Fila1 + n - 1, Columna2)
                    If PorColumnas Then Return New Range(Hoja, Fila1, Columna1 + n - 1, Fila2, Columna1 + n - 1)
                    Dim ancho = Columna2 - Columna1 + 1
                    Return New Range(Hoja, Fila1 + (n - 1) \ ancho, Columna1 + (n - 1) Mod ancho, Fila1 + (n - 1) \ ancho, Columna1 + (n - 1) Mod ancho)
                End If
                Dim f = Fila1 + CInt(RowIndex) - 1, c = Columna1 + CInt(ColumnIndex) - 1
                Return New Range(Hoja, f, c, f, c)
            End Get
            Set(value As Object)
                If TypeOf value Is Range Then value = DirectCast(value, Range).Value
                If ColumnIndex Is Nothing Then
                    DirectCast(Item(RowIndex), Range).Value = value
                Else
                    Hoja.Valor(Fila1 + CInt(RowIndex) - 1, Columna1 + CInt(ColumnIndex) - 1) = value
                End If
            End Set
        End Property

        Public Property Value As Object
            Get
                ' Only the top-left cell is returned, even for a multi-cell range, where Excel
                ' returns a two-dimensional array.
                Return Hoja.Valor(Fila1, Columna1)
            End Get
            Set(value As Object)
                For f = Fila1 To Math.Min(Fila2, MaxFilas)
                    For c = Columna1 To Math.Min(Columna2, MaxColumnas)
                        Hoja.Valor(f, c) = value
                    Next
                Next
            End Set
        End Property

        Public Function [End](Direction As XlDirection) As Range
            Dim f = Fila1, c = Columna1
            Dim df = 0, dc = 0
            Select Case Direction
                Case XlDirection.xlDown : df = 1
                Case XlDirection.xlUp : df = -1
                Case XlDirection.xlToRight : dc = 1
                Case XlDirection.xlToLeft : dc = -1
            End Select
            Dim Dentro = Function(ff As Integer, cc As Integer) ff >= 1 AndAlso ff <= MaxFilas AndAlso cc >= 1 AndAlso cc <= MaxColumnas
            Dim Llena = Function(ff As Integer, cc As Integer) Hoja.Celdas.ContainsKey(Tuple.Create(ff, cc))
            If Llena(f, c) AndAlso Dentro(f + df, c + dc) AndAlso Llena(f + df, c + dc) Then
                While Dentro(f + df, c + dc) AndAlso Llena(f + df, c + dc)
                    f += df : c += dc
                End While
            Else
                Dim ultima = Hoja.Celdas.Keys.Where(Function(k) If(df <> 0, k.Item2 = c AndAlso Math.Sign(k.Item1 - f) = df, k.Item1 = f AndAlso Math.Sign(k.Item2 - c) = dc)).
                    Select(Function(k) If(df <> 0, k.Item1, k.Item2)).ToList()
                If ultima.Count > 0 Then
                    If df <> 0 Then f = If(df > 0, ultima.Min(), ultima.Max()) Else c = If(dc > 0, ultima.Min(), ultima.Max())
                Else
                    If df > 0 Then f = MaxFilas
                    If df < 0 Then f = 1
                    If dc > 0 Then c = MaxColumnas
                    If dc < 0 Then c = 1
                End If
            End If
            Return New Range(Hoja, f, c, f, c)
        End Function

        Public ReadOnly Property Address As String
            Get
                Dim a = "$" & Letras(Columna1) & "$" & Fila1
                If Fila1 = Fila2 AndAlso Columna1 = Columna2 Then Return a
                Return a & ":$" & Letras(Columna2) & "$" & Fila2
            End Get
        End Property

        ''' <summary>
        ''' Locked, Font and Borders are plain objects made fresh with each Range, so a setting made
        ''' on them reaches no cell and is lost, unlike Excel.
        ''' </summary>
        Public Property Locked As Object = True
        Public Property HorizontalAlignment As Object = 1
        Public ReadOnly Property Font As New Font()
        Public ReadOnly Property Borders As New Borders()
        Public ReadOnly Property Validation As New Validation()

        ''' <summary>
        ''' Every row is taken as 15 points tall and every column as 48 wide, so these ignore the
        ''' real row heights and column widths Excel would report.
        ''' </summary>
        Public ReadOnly Property Top As Double
            Get
                Return (Fila1 - 1) * 15.0
            End Get
        End Property

        Public ReadOnly Property Left As Double
            Get
                Return (Columna1 - 1) * 48.0
            End Get
        End Property

        ''' <summary>
        ''' Returns True without changing any width, unlike Excel, which resizes the columns or rows
        ''' to their contents.
        ''' </summary>
        Public Function AutoFit() As Object
            Return True
        End Function
    End Class

    Public Class Font
        Public Property Bold As Object = False
    End Class

    Public Class Borders
        Public Property LineStyle As Object
    End Class

    Public Class Validation
        ''' <summary>
        ''' Empty here, so no rule is stored or enforced, whereas Excel then rejects entries outside
        ''' the rule.
        ''' </summary>
        Public Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing)
        End Sub
    End Class

    Public Class Pictures
        Public Function Insert(Filename As String) As Picture
            ' No image is placed on the sheet here; only the file name is kept.
            Return New Picture(Filename)
        End Function
    End Class

    Public Class Picture
        Public ReadOnly Property Filename As String

        Friend Sub New(filename As String)
            Me.Filename = filename
        End Sub

        Public Function [Select]() As Object
            Return True
        End Function
    End Class

    Public Class Shapes
        ''' <summary>
        ''' Position and size arguments are ignored and a Picture is returned, whereas Excel adds a
        ''' Shape at the given place.
        ''' </summary>
        Public Function AddPicture(Filename As String, LinkToFile As Microsoft.Office.Core.MsoTriState, SaveWithDocument As Microsoft.Office.Core.MsoTriState, Left As Object, Top As Object, Width As Object, Height As Object) As Object
            Return New Picture(Filename)
        End Function
    End Class
End Namespace
