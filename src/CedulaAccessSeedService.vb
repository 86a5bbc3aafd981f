Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Migracion idempotente y one-shot que se ejecuta ANTES de la
''' migracion de tablas Access-&gt;SQLite.
'''
''' Garantiza que las cedulas en Datos.accdb lleguen con sync_uuid
''' coherente a SQLite. Asi los registros historicos mantienen su
''' FK sync_uuid de cedula anclada al sync_uuid original preservado.
'''
''' Algoritmo:
'''  1. Abre Datos.accdb con provider ACE OleDb.
'''  2. Para cada (tabla, columna_nombre) en Insumos/Productos:
'''     - ALTER TABLE ADD COLUMN sync_uuid si no existe (idempotente).
'''     - Carga cedulas previas de SQLite para preservar estabilidad.
'''     - Para cada fila Access:
'''         * Si sync_uuid ya tiene valor -&gt; "YA_TENIAN" (skip).
'''         * Match por nombre normalizado contra SQLite previo
'''           -&gt; reusar UUID viejo ("PRESERVADAS").
'''         * Missing -&gt; nuevo GUID N ("GENERADAS").
'''         * UPDATE Access SET sync_uuid = ? WHERE ID = ?.
'''
''' Idempotente: segunda pasada no toca nada (todos ya tienen UUID).
''' </summary>
Public NotInheritable Class CedulaAccessSeedService

    ''' <summary>
    ''' Private constructor: the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public NotInheritable Class SeedResult
        Public Property Ok As Boolean
        Public Property Preservadas As Integer
        Public Property Generadas As Integer
        Public Property YaTenian As Integer
        Public Property ErrorMsg As String = ""
    End Class

    ''' <summary>
    ''' Asegura que Datos.accdb tenga sync_uuid por fila en Insumos
    ''' y Productos, y que cada uuid sea coherente con el estado
    ''' previo de SQLite (para que la migracion Access-&gt;SQLite
    ''' los preserve).
    ''' </summary>
    ''' <param name="datosAccdbPath">Ruta a Datos.accdb legacy canonico.</param>
    Public Shared Function AsegurarCedulasEnAccess(datosAccdbPath As String) _
        As SeedResult

        Dim res As New SeedResult
        Try
            ' A null or missing path returns Ok = False with a message instead of throwing.
            If String.IsNullOrWhiteSpace(datosAccdbPath) OrElse
               Not File.Exists(datosAccdbPath) Then
                res.ErrorMsg = "Datos.accdb no encontrado: " & If(datosAccdbPath, "(null)")
                Return res
            End If

            Dim accessConnStr As String =
                "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" &
                datosAccdbPath & ";Persist Security Info=False;"

            Dim sqliteConnStr As String = ObtenerConnStringSQLite()

            Using ole As New OleDbConnection(accessConnStr)
                ole.Open()

                ' Insumos runs before Productos, and both add to the same counters in res.
                SeedTabla(ole, sqliteConnStr, "Insumos", "Insumo", "insumos", _
                          res)
                SeedTabla(ole, sqliteConnStr, "Productos", "Producto", "productos", _
                          res)
            End Using

            ' Ok is False when SeedTabla could not finish a table; ErrorMsg tells why.
            res.Ok = (res.ErrorMsg = "")
            Return res
        Catch ex As Exception
            res.Ok = False
            res.ErrorMsg = ex.Message
            Return res
        End Try
    End Function

    Private Shared Sub SeedTabla(ole As OleDbConnection, sqliteConnStr As String, _
                                 accessTabla As String, accessNombreCol As String, _
                                 sqliteTabla As String, res As SeedResult)
        ' Any error, such as a missing table or a failing ALTER, abandons the rest of this
        ' table only and is kept in res.ErrorMsg. Rows already updated keep their uuid, and the
        ' counters keep what was counted so far.
        Try
            ' ----- Paso 1: asegurar columna sync_uuid -----
            Dim tuvoEstaColumnaAntes As Boolean =
                ColumnaExisteEnAccess(ole, accessTabla, "sync_uuid")
            ' If the schema lookup fails it reports False, and the ALTER then throws when the
            ' column exists, ending this table through the outer Catch.
            If Not tuvoEstaColumnaAntes Then
                Using alter As New OleDbCommand(
                    $"ALTER TABLE [{accessTabla}] ADD COLUMN sync_uuid TEXT(50)", ole)
                    alter.ExecuteNonQuery()
                End Using
            End If

            ' ----- Paso 2: cargar cedulas previas de SQLite (nombre -> uuid) -----
            Dim prevPorNombre As Dictionary(Of String, String) =
                CargarCedulasSqlite(sqliteConnStr, sqliteTabla)

            ' ----- Paso 3: iterar filas Access y normalizar sync_uuid -----
            Dim filas As New List(Of Tuple(Of Object, String, String)) ' (ID, nombre, sync_uuid_actual)
            ' All rows are read into memory first, so no reader is still open on the
            ' connection while the UPDATE commands below run on it.
            Using sel As New OleDbCommand(
                $"SELECT [ID], [{accessNombreCol}], [sync_uuid] FROM [{accessTabla}]", ole)
                Using rdr As OleDbDataReader = sel.ExecuteReader()
                    While rdr.Read()
                        ' ID stays an Object so the UPDATE receives the value with the type
                        ' Access returned.
                        Dim id As Object = rdr.GetValue(0)
                        Dim nom As String =
                            If(rdr.IsDBNull(1), "", rdr.GetValue(1).ToString())
                        Dim su As String =
                            If(rdr.IsDBNull(2), "", rdr.GetValue(2).ToString())
                        filas.Add(New Tuple(Of Object, String, String)(id, nom, su))
                    End While
                End Using
            End Using

            For Each f In filas
                ' A whitespace-only sync_uuid counts as empty and gets overwritten.
                If Not String.IsNullOrWhiteSpace(f.Item3) Then
                    res.YaTenian += 1
                    Continue For
                End If
                Dim nombre As String = NormalizarNombre(f.Item2)
                Dim uuid As String
                ' An empty normalized name never matches and always gets a fresh GUID. Only
                ' the first Access row with a given normalized name receives the preserved
                ' uuid; later ones get a fresh GUID.
                If Not String.IsNullOrEmpty(nombre) AndAlso prevPorNombre.ContainsKey(nombre) Then
                    uuid = prevPorNombre(nombre)
                    prevPorNombre.Remove(nombre)
                    res.Preservadas += 1
                Else
                    ' Format "N" yields 32 hex digits without hyphens, which fits TEXT(50).
                    uuid = Guid.NewGuid().ToString("N")
                    res.Generadas += 1
                End If
                ' OleDb binds "?" placeholders by position, not name, so the sync_uuid
                ' parameter must be added before the id parameter.
                Using upd As New OleDbCommand(
                    $"UPDATE [{accessTabla}] SET sync_uuid = ? WHERE [ID] = ?", ole)
                    upd.Parameters.AddWithValue("@sync_uuid", uuid)
                    upd.Parameters.AddWithValue("@id", f.Item1)
                    upd.ExecuteNonQuery()
                End Using
            Next
        Catch ex As Exception
            res.ErrorMsg = ex.Message
        End Try
    End Sub

    Private Shared Function ColumnaExisteEnAccess(ole As OleDbConnection, tabla As String,
                                                   columna As String) As Boolean
        Try
            Dim t As DataTable =
                ole.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tabla, Nothing})
            If t Is Nothing Then Return False
            For Each r As DataRow In t.Rows
                Dim n As String = r("COLUMN_NAME").ToString()
                ' Matching ignores case, so a column named SYNC_UUID also counts as present.
                If String.Equals(n, columna, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        Catch ex As Exception
            ' ignore
        End Try
        Return False
    End Function

    Private Shared Function CargarCedulasSqlite(sqliteConnStr As String, tabla As String) _
        As Dictionary(Of String, String)

        Dim prev As New Dictionary(Of String, String)
        Try
            ' Without a SQLite connection the map is empty, so every unlabeled row gets a new
            ' GUID.
            If String.IsNullOrEmpty(sqliteConnStr) Then Return prev
            Using cn As New System.Data.SQLite.SQLiteConnection(sqliteConnStr)
                cn.Open()
                Using cmd As New System.Data.SQLite.SQLiteCommand(
                    $"SELECT nombre, sync_uuid FROM {tabla} " &
                    $"WHERE sync_uuid IS NOT NULL AND sync_uuid <> ''", cn)
                    Using rdr As System.Data.SQLite.SQLiteDataReader = cmd.ExecuteReader()
                        While rdr.Read()
                            Dim nom As String =
                                If(rdr.IsDBNull(0), "", rdr.GetString(0))
                            Dim su As String =
                                If(rdr.IsDBNull(1), "", rdr.GetString(1))
                            Dim nk As String = NormalizarNombre(nom)
                            ' When several SQLite rows share a normalized name, the first one
                            ' read keeps its uuid and later ones are ignored.
                            If nk.Length > 0 AndAlso su.Length > 0 AndAlso
                               Not prev.ContainsKey(nk) Then
                                prev(nk) = su
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
        Return prev
    End Function

    Private Shared Function ObtenerConnStringSQLite() As String
        Try
            Dim svc = TryCast(V15DataServiceFactory.GetService(),
                SQLiteV15DataService)
            ' "" is returned when the service is not SQLite-backed or the factory throws.
            If svc IsNot Nothing Then Return svc.ConnectionString
        Catch ex As Exception
            ' no-op
        End Try
        Return ""
    End Function

    ' ============================================================
    ' NORMALIZACION. Asegura lookups deterministicos round-trip.
    ' ============================================================
    Private Shared Function NormalizarNombre(nombre As String) As String
        ' Both sides of the lookup use this, so names match across case, accents and spacing.
        ' Example: "  Ácido   Cítrico " becomes "acido citrico".
        If String.IsNullOrWhiteSpace(nombre) Then Return ""
        Dim t As String = nombre.Trim().ToLowerInvariant()
        t = QuitarAcentos(t)
        Dim sb As New StringBuilder()
        Dim prevSpace As Boolean = False
        For Each c As Char In t
            ' Any run of whitespace, tabs included, collapses to one space.
            If Char.IsWhiteSpace(c) Then
                If Not prevSpace Then sb.Append(" "c)
                prevSpace = True
            Else
                sb.Append(c)
                prevSpace = False
            End If
        Next
        Return sb.ToString().Trim()
    End Function

    Private Shared Function QuitarAcentos(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        ' FormD splits an accented letter into base letter plus combining mark. Dropping
        ' NonSpacingMark removes the accent, so "ñ" becomes "n", and FormC recombines what is
        ' left.
        Dim tmp As String = s.Normalize(NormalizationForm.FormD)
        Dim sb As New StringBuilder()
        For Each c As Char In tmp
            Dim cat As UnicodeCategory = CharUnicodeInfo.GetUnicodeCategory(c)
            If cat <> UnicodeCategory.NonSpacingMark Then
                sb.Append(c)
            End If
        Next
        Return sb.ToString().Normalize(NormalizationForm.FormC)
    End Function

End Class
