' Stand-in for the Access (ACE) SQL dialect, used by the System.Data.OleDb stand-in: rewrites the
' Access SQL the program sends into SQLite's, and turns the values it writes as text (Colombian
' dates and numbers, True/False) into the type of the column they go to, as ACE does.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend Class AccessToken
        ' S string, B [name], D #date#, W word, N number, P parameter, O operator, E space
        Public Tipo As Char
        Public Texto As String
        Public Sub New(tipo As Char, texto As String)
            Me.Tipo = tipo
            Me.Texto = texto
        End Sub
    End Class

    Friend Class AccessTraduccion
        Public Sql As String            ' Nothing: nothing to run (an Access-only DDL)
        Public Ddl As Boolean
        Public TiposParametros As New List(Of String)   ' declared type of the column each distinct marker goes to
    End Class

    ''' <summary>
    ''' Every SQL text goes through Traducir before it runs, so this class alone decides which
    ''' Access behaviours carry over to SQLite and which are dropped or changed.
    ''' </summary>
    Friend NotInheritable Class AccessSql

        Private Shared ReadOnly Reservadas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "IN", "LIKE", "BETWEEN", "IS", "NULL", "SET", "VALUES",
            "INSERT", "INTO", "UPDATE", "DELETE", "ON", "JOIN", "LEFT", "RIGHT", "INNER", "OUTER", "GROUP", "ORDER",
            "BY", "HAVING", "AS", "DISTINCT", "TOP", "UNION", "ALL", "ASC", "DESC", "TRUE", "FALSE", "CASE", "WHEN",
            "THEN", "ELSE", "END", "EXISTS"}

        Private Shared ReadOnly CoCulture As CultureInfo = CultureInfo.GetCultureInfo("es-CO")

        Public Shared Function Traducir(sql As String, cn As OleDbConnection) As AccessTraduccion
            Dim r As New AccessTraduccion
            Dim s As String = If(sql, "").Trim().TrimEnd(";"c)
            If Regex.IsMatch(s, "^(CREATE|ALTER|DROP)\s", RegexOptions.IgnoreCase) Then
                r.Ddl = True
                r.Sql = TraducirDdl(s)
                Return r
            End If

            Dim t As List(Of AccessToken) = Tokenizar(s)
            Dim tablas As List(Of String) = Tablas_Sentencia(t)
            Dim primera As String = t.Where(Function(x) x.Tipo = "W"c).Select(Function(x) x.Texto.ToUpperInvariant()).FirstOrDefault()

            ' DELETE col FROM / DELETE * FROM
            If primera = "DELETE" Then
                Dim i0 As Integer = t.FindIndex(Function(x) x.Tipo = "W"c AndAlso x.Texto.Equals("DELETE", StringComparison.OrdinalIgnoreCase))
                Dim i1 As Integer = t.FindIndex(Function(x) x.Tipo = "W"c AndAlso x.Texto.Equals("FROM", StringComparison.OrdinalIgnoreCase))
                For i As Integer = i0 + 1 To i1 - 1
                    t(i) = New AccessToken("E"c, " ")
                Next
            End If

            QuitarTop(t)
            ExpandirAlias(t)

            ' Column each value goes to: by position in INSERT ... VALUES, else the column it is compared with or assigned to
            Dim columnaInsert As New Dictionary(Of Integer, String)
            If primera = "INSERT" Then ColumnasInsert(t, columnaInsert)

            Dim marcas As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For k As Integer = 0 To t.Count - 1
                Dim x As AccessToken = t(k)
                Select Case x.Tipo
                    Case "B"c
                        ' Excel sheets: [Hoja$] is the table [Hoja]
                        If x.Texto.EndsWith("$]") Then x.Texto = x.Texto.Substring(0, x.Texto.Length - 2) & "]"
                    Case "D"c
                        Dim f As Object = Fecha(x.Texto.Trim("#"c), True)
                        x.Tipo = "S"c
                        x.Texto = If(f Is Nothing, x.Texto.Trim("#"c), TextoFecha(CDate(f)))
                    Case "O"c
                        If x.Texto = "&" Then x.Texto = "||"
                        ' The rewrite forces real division because SQLite divides two integers as
                        ' whole numbers, so 7/2 gives 3 there, while Access gives 3.5.
                        If x.Texto = "/" Then x.Texto = "*1.0/"
                End Select
                If x.Tipo = "S"c OrElse x.Tipo = "P"c Then
                    Dim col As String = Nothing
                    If Not columnaInsert.TryGetValue(k, col) Then col = ColumnaAsociada(t, k)
                    Dim tipoCol As String = If(col Is Nothing, Nothing, cn.TipoColumna(tablas, col))
                    If x.Tipo = "S"c Then
                        ConvertirLiteral(x, tipoCol)
                    Else
                        Dim n As Integer
                        If x.Texto = "?" OrElse Not marcas.TryGetValue(x.Texto, n) Then
                            n = r.TiposParametros.Count
                            r.TiposParametros.Add(tipoCol)
                            If x.Texto <> "?" Then marcas(x.Texto) = n
                        End If
                        x.Texto = "@p" & n
                    End If
                End If
            Next

            Dim sb As New StringBuilder
            For Each x As AccessToken In t
                sb.Append(If(x.Tipo = "S"c, "'" & x.Texto.Replace("'", "''") & "'", x.Texto))
            Next
            r.Sql = sb.ToString()
            Return r
        End Function

        Private Shared Function TraducirDdl(s As String) As String
            s = Regex.Replace(s, "\s+WITH\s+COMP(RESSION)?\b", "", RegexOptions.IgnoreCase)
            Dim o As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            ' ALTER COLUMN gives no SQL, so nothing runs and the column keeps its old type and
            ' size, whereas ACE changes the column as asked.
            If Regex.IsMatch(s, "^ALTER\s+TABLE\s+\S+\s+ALTER\s+COLUMN\s", o) Then Return Nothing
            Dim m As Match = Regex.Match(s, "^DROP\s+INDEX\s+(\S+)\s+ON\s+\S+$", o)
            If m.Success Then
                ' Dropping the index named PrimaryKey is skipped, so the table keeps its key,
                ' while ACE removes the primary key index.
                If m.Groups(1).Value.Trim("["c, "]"c).Equals("PRIMARYKEY", StringComparison.OrdinalIgnoreCase) Then Return Nothing
                Return "DROP INDEX IF EXISTS " & m.Groups(1).Value
            End If
            m = Regex.Match(s, "^(ALTER\s+TABLE\s+\S+\s+ADD\s+)(?:COLUMN\s+)?(.*)$", o)
            If m.Success Then
                ' A constraint or key added to an existing table is dropped without effect,
                ' whereas ACE adds it to the table.
                If Regex.IsMatch(m.Groups(2).Value, "^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN)\b", o) Then Return Nothing
                Return m.Groups(1).Value & "COLUMN " & DefinirColumna(m.Groups(2).Value)
            End If
            m = Regex.Match(s, "^(CREATE\s+TABLE\s+[^(]+\()(.*)\)$", o)
            If m.Success Then
                Dim defs As New List(Of String)
                For Each d As String In Partir(m.Groups(2).Value)
                    defs.Add(If(Regex.IsMatch(d.Trim(), "^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN)\b", o), d.Trim(), DefinirColumna(d)))
                Next
                Return m.Groups(1).Value & String.Join(", ", defs) & ")"
            End If
            Return s
        End Function

        Private Shared Function DefinirColumna(d As String) As String
            Dim m As Match = Regex.Match(d.Trim(), "^(\[[^\]]+\]|\S+)\s*(.*)$", RegexOptions.Singleline)
            Dim nombre As String = m.Groups(1).Value
            Dim resto As String = m.Groups(2).Value.Trim()
            ' Here the counter column also becomes the table's primary key, while in Access a
            ' COUNTER column is a key only when it is declared as one.
            If Regex.IsMatch(resto, "^(COUNTER|AUTOINCREMENT)\b|\bIDENTITY\b", RegexOptions.IgnoreCase) Then
                Return nombre & " INTEGER PRIMARY KEY AUTOINCREMENT"
            End If
            If Regex.IsMatch(resto, "^(TEXT|VARCHAR|NVARCHAR|CHAR|NCHAR|MEMO|LONGTEXT|STRING|LONGCHAR|NOTE)\b", RegexOptions.IgnoreCase) Then
                resto &= " COLLATE NOCASE"
            End If
            Return nombre & " " & resto
        End Function

        ' Splits at the commas outside parentheses
        Private Shared Function Partir(s As String) As List(Of String)
            Dim l As New List(Of String)
            Dim nivel As Integer = 0, desde As Integer = 0
            For i As Integer = 0 To s.Length - 1
                If s(i) = "("c Then nivel += 1
                If s(i) = ")"c Then nivel -= 1
                If s(i) = ","c AndAlso nivel = 0 Then
                    l.Add(s.Substring(desde, i - desde))
                    desde = i + 1
                End If
            Next
            l.Add(s.Substring(desde))
            Return l
        End Function

        Public Shared Function Tokenizar(s As String) As List(Of AccessToken)
            Dim t As New List(Of AccessToken)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Dim j As Integer = i + 1
                If c = "'"c OrElse c = """"c Then
                    Dim sb As New StringBuilder
                    While j < s.Length
                        If s(j) = c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = c Then
                                sb.Append(c)
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        sb.Append(s(j))
                        j += 1
                    End While
                    t.Add(New AccessToken("S"c, sb.ToString()))
                    i = j + 1
                    Continue While
                ElseIf c = "["c Then
                    j = s.IndexOf("]"c, i)
                    If j < 0 Then j = s.Length - 1
                    t.Add(New AccessToken("B"c, s.Substring(i, j - i + 1)))
                    i = j + 1
                    Continue While
                ElseIf c = "#"c AndAlso s.IndexOf("#"c, i + 1) > 0 AndAlso
                       Regex.IsMatch(s.Substring(i + 1, s.IndexOf("#"c, i + 1) - i - 1), "^[0-9/:\-. apmAPM]+$") Then
                    j = s.IndexOf("#"c, i + 1)
                    t.Add(New AccessToken("D"c, s.Substring(i, j - i + 1)))
                    i = j + 1
                    Continue While
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    t.Add(New AccessToken("W"c, s.Substring(i, j - i)))
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso j < s.Length AndAlso Char.IsDigit(s(j))) Then
                    While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    t.Add(New AccessToken("N"c, s.Substring(i, j - i)))
                ElseIf c = "?"c Then
                    t.Add(New AccessToken("P"c, "?"))
                ElseIf c = "@"c AndAlso j < s.Length AndAlso (Char.IsLetter(s(j)) OrElse s(j) = "_"c) Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    t.Add(New AccessToken("P"c, s.Substring(i, j - i)))
                ElseIf Char.IsWhiteSpace(c) Then
                    While j < s.Length AndAlso Char.IsWhiteSpace(s(j))
                        j += 1
                    End While
                    t.Add(New AccessToken("E"c, " "))
                ElseIf (c = "<"c OrElse c = ">"c OrElse c = "!"c) AndAlso j < s.Length AndAlso (s(j) = "="c OrElse s(j) = ">"c) Then
                    j += 1
                    t.Add(New AccessToken("O"c, s.Substring(i, 2)))
                Else
                    t.Add(New AccessToken("O"c, c.ToString()))
                End If
                i = j
            End While
            Return t
        End Function

        Private Shared Function EsPalabra(x As AccessToken, palabra As String) As Boolean
            Return x.Tipo = "W"c AndAlso x.Texto.Equals(palabra, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Siguiente(t As List(Of AccessToken), k As Integer) As Integer
            k += 1
            While k < t.Count AndAlso t(k).Tipo = "E"c
                k += 1
            End While
            Return k
        End Function

        Private Shared Function Anterior(t As List(Of AccessToken), k As Integer) As Integer
            k -= 1
            While k >= 0 AndAlso t(k).Tipo = "E"c
                k -= 1
            End While
            Return k
        End Function

        Private Shared Function Nombre(x As AccessToken) As String
            Return If(x.Tipo = "B"c, x.Texto.Trim("["c, "]"c), x.Texto)
        End Function

        Private Shared Function Tablas_Sentencia(t As List(Of AccessToken)) As List(Of String)
            Dim l As New List(Of String)
            For k As Integer = 0 To t.Count - 1
                If EsPalabra(t(k), "FROM") OrElse EsPalabra(t(k), "JOIN") OrElse EsPalabra(t(k), "UPDATE") OrElse EsPalabra(t(k), "INTO") Then
                    Dim j As Integer = Siguiente(t, k)
                    While j < t.Count AndAlso (t(j).Tipo = "W"c OrElse t(j).Tipo = "B"c)
                        l.Add(Nombre(t(j)).TrimEnd("$"c))
                        ' FROM a, b
                        j = Siguiente(t, j)
                        If j < t.Count AndAlso t(j).Tipo = "W"c AndAlso Not Reservadas.Contains(t(j).Texto) Then j = Siguiente(t, j)
                        If j >= t.Count OrElse t(j).Texto <> "," OrElse Not EsPalabra(t(k), "FROM") Then Exit While
                        j = Siguiente(t, j)
                    End While
                End If
            Next
            Return l
        End Function

        ' SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n, at the end of that SELECT's scope
        Private Shared Sub QuitarTop(t As List(Of AccessToken))
            For k As Integer = t.Count - 1 To 0 Step -1
                If Not EsPalabra(t(k), "SELECT") Then Continue For
                Dim j As Integer = Siguiente(t, k)
                If j < t.Count AndAlso EsPalabra(t(j), "DISTINCT") Then j = Siguiente(t, j)
                If j >= t.Count OrElse Not EsPalabra(t(j), "TOP") Then Continue For
                Dim n As Integer = Siguiente(t, j)
                If n >= t.Count OrElse t(n).Tipo <> "N"c Then Continue For
                Dim limite As String = " LIMIT " & t(n).Texto & " "
                t(j) = New AccessToken("E"c, " ")
                t(n) = New AccessToken("E"c, " ")
                Dim nivel As Integer = 0, fin As Integer = t.Count
                For i As Integer = n + 1 To t.Count - 1
                    If t(i).Texto = "(" Then nivel += 1
                    If t(i).Texto = ")" Then
                        If nivel = 0 Then
                            fin = i
                            Exit For
                        End If
                        nivel -= 1
                    End If
                Next
                t.Insert(fin, New AccessToken("O"c, limite))
            Next
        End Sub

        ' Access lets a SELECT item use the alias of an earlier item; SQLite does not
        Private Shared Sub ExpandirAlias(t As List(Of AccessToken))
            Dim k As Integer = t.FindIndex(Function(x) EsPalabra(x, "SELECT"))
            If k < 0 Then Return
            Dim alias_ As New Dictionary(Of String, List(Of AccessToken))(StringComparer.OrdinalIgnoreCase)
            Dim inicio As Integer = k + 1, nivel As Integer = 0
            For i As Integer = k + 1 To t.Count - 1
                Dim x As AccessToken = t(i)
                If x.Texto = "(" Then nivel += 1
                If x.Texto = ")" Then nivel -= 1
                If nivel <> 0 Then Continue For
                Dim finItem As Boolean = x.Texto = "," OrElse EsPalabra(x, "FROM")
                If Not finItem Then Continue For
                ' item inicio..i-1: expr AS alias
                Dim a As Integer = Anterior(t, i)
                Dim asK As Integer = Anterior(t, a)
                If a > inicio AndAlso asK > inicio AndAlso EsPalabra(t(asK), "AS") Then
                    Dim expr As List(Of AccessToken) = t.GetRange(inicio, asK - inicio)
                    Dim nombreAlias As String = Nombre(t(a))
                    For q As Integer = inicio To asK - 1
                        Dim y As AccessToken = t(q)
                        If (y.Tipo = "W"c OrElse y.Tipo = "B"c) AndAlso alias_.ContainsKey(Nombre(y)) AndAlso
                           Not (q > 0 AndAlso t(q - 1).Texto = ".") AndAlso Not (q + 1 < t.Count AndAlso t(q + 1).Texto = "(") Then
                            Dim sb As New StringBuilder("(")
                            For Each z As AccessToken In alias_(Nombre(y))
                                sb.Append(If(z.Tipo = "S"c, "'" & z.Texto.Replace("'", "''") & "'", z.Texto))
                            Next
                            t(q) = New AccessToken("O"c, sb.Append(")").ToString())
                        End If
                    Next
                    If Not expr.Any(Function(y) y.Tipo = "W"c AndAlso y.Texto.Equals(nombreAlias, StringComparison.OrdinalIgnoreCase)) Then
                        alias_(nombreAlias) = t.GetRange(inicio, asK - inicio)
                    End If
                End If
                If EsPalabra(x, "FROM") Then Exit For
                inicio = i + 1
            Next
        End Sub

        Private Shared Sub ColumnasInsert(t As List(Of AccessToken), mapa As Dictionary(Of Integer, String))
            Dim k As Integer = t.FindIndex(Function(x) x.Texto = "(")
            Dim v As Integer = t.FindIndex(Function(x) EsPalabra(x, "VALUES"))
            If k < 0 OrElse v < k Then Return
            Dim cols As New List(Of String)
            For i As Integer = k + 1 To v - 1
                If t(i).Tipo = "W"c OrElse t(i).Tipo = "B"c Then cols.Add(Nombre(t(i)))
            Next
            Dim p As Integer = Siguiente(t, v)
            If p >= t.Count OrElse t(p).Texto <> "(" Then Return
            Dim nivel As Integer = 0, n As Integer = 0, primero As Integer = -1, cuenta As Integer = 0
            For i As Integer = p + 1 To t.Count - 1
                Dim x As AccessToken = t(i)
                If x.Texto = "(" Then nivel += 1
                If nivel = 0 AndAlso (x.Texto = "," OrElse x.Texto = ")") Then
                    If cuenta = 1 AndAlso n < cols.Count Then mapa(primero) = cols(n)
                    n += 1
                    cuenta = 0
                    If x.Texto = ")" Then Exit For
                    Continue For
                End If
                If x.Texto = ")" Then nivel -= 1
                If x.Tipo <> "E"c Then
                    cuenta += 1
                    primero = i
                End If
            Next
        End Sub

        ' The column a literal or parameter is compared with or assigned to: col = x, col - x, col IN (.., x), col BETWEEN .. AND x
        Private Shared Function ColumnaAsociada(t As List(Of AccessToken), k As Integer) As String
            Dim j As Integer = Anterior(t, k)
            While j >= 0
                Dim x As AccessToken = t(j)
                Select Case x.Tipo
                    Case "S"c, "N"c, "P"c
                    Case "O"c
                        If Not {"=", "<>", "<", ">", "<=", ">=", "!=", "+", "-", "*", "/", ",", "("}.Contains(x.Texto) Then Return Nothing
                    Case "B"c
                        Return Nombre(x)
                    Case "W"c
                        Dim u As String = x.Texto.ToUpperInvariant()
                        If u = "AND" Then
                            Dim b As Integer = Anterior(t, Anterior(t, j))
                            If b < 0 OrElse Not EsPalabra(t(b), "BETWEEN") Then Return Nothing
                            j = b
                        ElseIf u = "IN" OrElse u = "NOT" OrElse u = "LIKE" OrElse u = "BETWEEN" Then
                        ElseIf Reservadas.Contains(u) Then
                            Return Nothing
                        Else
                            Return x.Texto
                        End If
                    Case Else
                        Return Nothing
                End Select
                j = Anterior(t, j)
            End While
            Return Nothing
        End Function

        ' F date, N number, B yes/no, T text or unknown
        Public Shared Function Clase(tipo As String) As Char
            If String.IsNullOrEmpty(tipo) Then Return "?"c
            Dim u As String = tipo.ToUpperInvariant()
            If u.Contains("DATE") OrElse u.Contains("TIME") Then Return "F"c
            If {"YESNO", "BIT", "BOOL", "BOOLEAN", "LOGICAL"}.Contains(u) Then Return "B"c
            If u.Contains("CHAR") OrElse u.Contains("TEXT") Then Return "T"c
            If u.Contains("INT") OrElse Regex.IsMatch(u, "^(MONEY|CURRENCY|DOUBLE|FLOAT|REAL|SINGLE|DECIMAL|NUMERIC|NUMBER|LONG|BYTE|COUNTER|AUTOINCREMENT)") Then Return "N"c
            Return "T"c
        End Function

        Private Shared Sub ConvertirLiteral(x As AccessToken, tipoCol As String)
            Select Case Clase(tipoCol)
                Case "F"c
                    Dim f As Object = Fecha(x.Texto, False)
                    If f IsNot Nothing Then x.Texto = TextoFecha(CDate(f))
                    If x.Texto.Trim() = "" Then
                        x.Tipo = "W"c
                        x.Texto = "NULL"
                    End If
                Case "N"c
                    Dim n As Object = Numero(x.Texto)
                    If n IsNot Nothing Then
                        x.Tipo = "N"c
                        x.Texto = CDbl(n).ToString("R", CultureInfo.InvariantCulture)
                    ElseIf x.Texto.Trim() = "" Then
                        x.Tipo = "W"c
                        x.Texto = "NULL"
                    End If
                Case "B"c
                    Dim b As Object = SiNo(x.Texto)
                    If b IsNot Nothing Then
                        x.Tipo = "N"c
                        x.Texto = If(CBool(b), "1", "0")
                    End If
            End Select
        End Sub

        ' A value bound to a marker, in the form its column keeps
        Public Shared Function ValorParametro(v As Object, tipoCol As String) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Dim c As Char = Clase(tipoCol)
            If TypeOf v Is DateTime Then Return If(c = "T"c, CDate(v).ToString(), TextoFecha(CDate(v)))
            ' Decimal values are bound as Double, so they are stored as binary floating point
            ' rather than in the fixed-point Currency or Decimal form that ACE keeps.
            If TypeOf v Is Decimal Then Return CDbl(v)
            If TypeOf v Is String Then
                Dim s As String = CStr(v)
                Dim r As Object = Nothing
                Select Case c
                    Case "F"c : r = Fecha(s, False) : If r IsNot Nothing Then r = TextoFecha(CDate(r))
                    Case "N"c : r = Numero(s)
                    Case "B"c : r = SiNo(s)
                End Select
                If r IsNot Nothing Then Return r
                If c <> "T"c AndAlso c <> "?"c AndAlso s.Trim() = "" Then Return DBNull.Value
            End If
            Return v
        End Function

        ' Dates are kept as yyyy-MM-dd HH:mm:ss; a time alone sits on 1899-12-30, as in Access
        Public Shared Function TextoFecha(d As DateTime) As String
            If d.Date = DateTime.MinValue.Date Then d = New DateTime(1899, 12, 30).Add(d.TimeOfDay)
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Public Shared Function Fecha(s As String, mesPrimero As Boolean) As Object
            s = If(s, "").Trim()
            If s = "" Then Return Nothing
            Dim d As DateTime
            Dim iso() As String = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK"}
            If DateTime.TryParseExact(s, iso, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            ' #m/d/yyyy# literals are read month first, as Access does
            If mesPrimero AndAlso DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, d) Then Return d
            ' "3:45:00 p. m." and the like
            Dim n As String = Regex.Replace(s, "\b([ap])\.\s*m\.", "$1m", RegexOptions.IgnoreCase)
            For Each cu As CultureInfo In {CultureInfo.CurrentCulture, CoCulture}
                If DateTime.TryParse(s, cu, DateTimeStyles.NoCurrentDateDefault, d) Then Return d
                If DateTime.TryParse(n, cu, DateTimeStyles.NoCurrentDateDefault, d) Then Return d
            Next
            If DateTime.TryParse(n, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, d) Then Return d
            Return Nothing
        End Function

        Public Shared Function Numero(s As String) As Object
            s = If(s, "").Trim()
            Dim d As Double
            ' also money as the forms show it: "$1.500"
            For Each cu As CultureInfo In {CultureInfo.CurrentCulture, CoCulture, CultureInfo.InvariantCulture}
                If Double.TryParse(s, NumberStyles.Float, cu, d) Then Return d
                If Double.TryParse(s.Replace("$", ""), NumberStyles.Number, cu, d) Then Return d
            Next
            Return Nothing
        End Function

        Private Shared Function SiNo(s As String) As Object
            Select Case If(s, "").Trim().ToLowerInvariant()
                Case "true", "verdadero", "-1", "1", "yes", "sí", "si", "on" : Return True
                Case "false", "falso", "0", "no", "off" : Return False
            End Select
            Return Nothing
        End Function

        ' Error text and code the way ACE gives them, so the code's checks ("already exists", 0x80040E14) fit
        Public Shared Function Excepcion(ex As Exception) As Exception
            If TypeOf ex Is OleDbException Then Return ex
            Dim msg As String = ex.Message
            ' Only the three SQLite messages matched below get an ACE-style text or code; any
            ' other error keeps SQLite's message under this single code, whereas ACE reports a
            ' code of its own for each kind of error.
            Dim codigo As Integer = &H80040E14
            Dim m As Match = Regex.Match(msg, "duplicate column name: (\S+)")
            If m.Success Then
                msg = "Field '" & m.Groups(1).Value & "' already exists in table. (" & msg & ")"
            ElseIf msg.Contains("no such column") Then
                msg = "No value given for one or more required parameters. (" & msg & ")"
                codigo = &H80040E10
            ElseIf msg.Contains("no such table") Then
                codigo = &H80040E37
            End If
            Return New OleDbException(msg, codigo, ex)
        End Function

    End Class

    ' MONTH(), YEAR() and DAY() of the dates as stored
    <SQLiteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccessMonth
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Only a text argument that parses as a date gives a month; a number gives Null here,
            ' whereas Access Month() reads a number as a date serial, so Month(45000) has a value
            ' there. YEAR and DAY below follow the same rule.
            Dim f As Object = If(TypeOf args(0) Is String, AccessSql.Fecha(CStr(args(0)), False), Nothing)
            Return If(f Is Nothing, CObj(DBNull.Value), CDate(f).Month)
        End Function
    End Class

    <SQLiteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccessYear
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim f As Object = If(TypeOf args(0) Is String, AccessSql.Fecha(CStr(args(0)), False), Nothing)
            Return If(f Is Nothing, CObj(DBNull.Value), CDate(f).Year)
        End Function
    End Class

    <SQLiteFunction(Name:="DAY", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccessDay
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim f As Object = If(TypeOf args(0) Is String, AccessSql.Fecha(CStr(args(0)), False), Nothing)
            Return If(f Is Nothing, CObj(DBNull.Value), CDate(f).Day)
        End Function
    End Class

End Namespace
