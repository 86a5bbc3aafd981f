' Copies customer data from the Clientes table of Datos.accdb into the clientes table of
' callavia.db without deleting anything. Enriquecer first reads the whole Access table into
' memory. Inside one SQLite transaction, it then matches each row against active local customers
' by phone and then by name through BuscarLocal. It either fills only the empty local columns or
' inserts a new customer. Col and FechaIso turn every Access value into a trimmed string, where
' empty means missing. Option Compare Text makes the VB string comparisons case-insensitive, while
' the SQL uses lower() and TRIM instead.
Option Compare Text

Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' ENRIQUECIMIENTO puro de clientes legacy. Compara por Nombre/Telefono,
''' nunca por Id numérico (colisión Access-AutoNumber vs SQLite-INTEGER).
''' Idempotente: nunca degrada una columna que ya trae valor.
''' </summary>
Public NotInheritable Class ClientesEnriquecimientoService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Ok is True only after a commit or when the Access table is empty. On failure ErrorMsg holds
    ''' the exception message, and the counters may be non-zero even though their changes were
    ''' rolled back.
    ''' </summary>
    Public NotInheritable Class Resultado
        Public Property Ok As Boolean
        Public Property TotalAccess As Integer
        Public Property Enriquecidos As Integer
        Public Property Insertados As Integer
        Public Property ErrorMsg As String = ""
    End Class

    ''' <summary>Lee Datos.accdb Clientes y enriquece Callavia.db SIN borrar nada.</summary>
    Public Shared Function Enriquecer() As Resultado
        Dim r As New Resultado()
        Try
            Dim rutaDatos As String = Variables_Generales.Ruta
            If String.IsNullOrWhiteSpace(rutaDatos) Then
                r.ErrorMsg = "Ruta no configurada"
                Return r
            End If

            ' TrimEnd strips trailing separators so both files resolve in the same folder whether
            ' or not Ruta ends with a slash.
            Dim rutaAccdb As String = System.IO.Path.Combine(rutaDatos.TrimEnd("\"c, "/"c), "Datos.accdb")
            Dim rutaSqlite As String = System.IO.Path.Combine(rutaDatos.TrimEnd("\"c, "/"c), "callavia.db")

            If Not System.IO.File.Exists(rutaAccdb) OrElse Not System.IO.File.Exists(rutaSqlite) Then
                r.ErrorMsg = "Datos.accdb o callavia.db no encontrados"
                Return r
            End If

            ' ── 1) LEER Access a un DataTable en memoria ──
            Dim dtAcc As New DataTable()
            ' Requires the ACE OLE DB 12.0 provider. The Access connection is closed before SQLite
            ' is opened, and Access is only read.
            Using connAcc As New OleDbConnection($"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={rutaAccdb};Persist Security Info=False;")
                connAcc.Open()
                Using da As New OleDbDataAdapter("SELECT * FROM [Clientes]", connAcc)
                    da.Fill(dtAcc)
                End Using
            End Using
            r.TotalAccess = dtAcc.Rows.Count
            ' An empty Access table is a success with all counts at zero, and callavia.db is never
            ' opened.
            If r.TotalAccess = 0 Then
                r.Ok = True
                Return r
            End If

            ' ── 2) ENRIQUECER Callavia.db ──
            Using connL As New SQLiteConnection($"Data Source={rutaSqlite};Version=3;")
                connL.Open()
                ' One transaction covers every row. If any statement or conversion throws, the
                ' Using disposes the transaction without Commit, and SQLite rolls back every
                ' update and insert of the run.
                Using tx As SQLiteTransaction = connL.BeginTransaction()
                    For Each dr As DataRow In dtAcc.Rows
                        ' Col yields "" for absent columns and nulls, so a legacy table without,
                        ' for example, Anexo still runs with that field empty.
                        Dim identAcc As String = Col(dtAcc, dr, "Id")
                        Dim nombreAcc As String = Col(dtAcc, dr, "Nombre")
                        Dim telAcc As String = Col(dtAcc, dr, "Telefono")
                        Dim dirAcc As String = Col(dtAcc, dr, "Direccion")
                        Dim anexoAcc As String = Col(dtAcc, dr, "Anexo")
                        Dim correoAcc As String = Col(dtAcc, dr, "Correo")
                        Dim fechaAccIso As String = FechaIso(Col(dtAcc, dr, "Fecha_Nacimiento"))

                        ' Rows without a name are skipped and counted nowhere, because the name is
                        ' both the fallback lookup key and the insert's duplicate key.
                        If nombreAcc = "" Then Continue For

                        ' ── BÚSQUEDA por Telefono y luego Nombre (NUNCA por Id) ──
                        Dim idLocal As Integer = 0
                        Dim identificacionLocal As String = ""
                        ' BuscarLocal writes idLocal only when it finds a row. So 0 after the
                        ' phone lookup means no active client has that phone, and the name lookup
                        ' follows; with telAcc "" only the name is tried.
                        If telAcc <> "" Then
                            BuscarLocal(connL, tx, "TRIM(COALESCE(telefono,'')) = @v", telAcc, idLocal, identificacionLocal)
                        End If
                        If idLocal = 0 Then
                            BuscarLocal(connL, tx, "lower(TRIM(COALESCE(nombre,''))) = lower(@v)", nombreAcc, idLocal, identificacionLocal)
                        End If

                        If idLocal > 0 Then
                            ' ──────────── CLIENTE YA EXISTE: ENRIQUECER ────────────
                            If identificacionLocal = "" Then
                                ' Only a match with empty identificacion is enriched.
                                ' Identificacion is overwritten, and each other column changes
                                ' only when it is null or blank after trimming, so rerunning with
                                ' the same data changes nothing further.
                                Using cmdUpd = New SQLiteCommand(
                                    "UPDATE clientes SET " &
                                    "identificacion = @ident, " &
                                    "telefono   = CASE WHEN TRIM(COALESCE(telefono,''))   = '' THEN @tel    ELSE telefono   END, " &
                                    "direccion  = CASE WHEN TRIM(COALESCE(direccion,''))  = '' THEN @dir    ELSE direccion  END, " &
                                    "anexo      = CASE WHEN TRIM(COALESCE(anexo,''))      = '' THEN @anexo  ELSE anexo      END, " &
                                    "correo     = CASE WHEN TRIM(COALESCE(correo,''))     = '' THEN @correo ELSE correo     END, " &
                                    "cumpleanos = CASE WHEN TRIM(COALESCE(cumpleanos,'')) = '' THEN @cumple ELSE cumpleanos END " &
                                    "WHERE id = @id", connL, tx)
                                    ' An empty Access Id stores NULL rather than an empty string.
                                    cmdUpd.Parameters.AddWithValue("@ident", If(identAcc <> "", CObj(identAcc), DBNull.Value))
                                    cmdUpd.Parameters.AddWithValue("@tel", telAcc)
                                    cmdUpd.Parameters.AddWithValue("@dir", dirAcc)
                                    cmdUpd.Parameters.AddWithValue("@anexo", anexoAcc)
                                    cmdUpd.Parameters.AddWithValue("@correo", correoAcc)
                                    cmdUpd.Parameters.AddWithValue("@cumple", fechaAccIso)
                                    cmdUpd.Parameters.AddWithValue("@id", idLocal)
                                    ' Counts a matched row even when every CASE kept the existing
                                    ' value.
                                    If cmdUpd.ExecuteNonQuery() > 0 Then r.Enriquecidos += 1
                                End Using
                            End If
                            ' Si ya tenía identificación en local, NO la tocamos ni
                            ' reportamos conflicto (decisión del usuario: solo insertamos y aplicamos).
                        Else
                            ' ──────────── CLIENTE NO EXISTE: INSERTAR ────────────
                            ' WHERE NOT EXISTS por Nombre (tolerante a trailing spaces) y por
                            ' identificación (si Access trae no-vacío). INSERT ... SELECT ... WHERE
                            ' NOT EXISTS es el único patrón ANSI/SQLite que respeta un SELECT con
                            ' WHERE; el combo VALUES+WHERE-NOT-EXISTS NO inserta porque VALUES
                            ' inyecta siempre al menos una fila. Retorna 1 si inserta, 0 si omite.
                            Using cmdIns = New SQLiteCommand(
                                "INSERT INTO clientes (nombre, identificacion, telefono, direccion, anexo, correo, cumpleanos, activo) " &
                                "SELECT @nom, @ident, @tel, @dir, @anexo, @correo, @cumple, 1 " &
                                "WHERE NOT EXISTS (" &
                                "SELECT 1 FROM clientes " &
                                "WHERE lower(TRIM(COALESCE(nombre,''))) = lower(@nom)" &
                                ") " &
                                "AND (@ident = '' OR NOT EXISTS (" &
                                "SELECT 1 FROM clientes " &
                                "WHERE TRIM(COALESCE(identificacion,'')) = @ident" &
                                "))", connL, tx)
                                ' This duplicate check also sees inactive clients, unlike
                                ' BuscarLocal. So a row whose name matches only an inactive local
                                ' client is neither updated nor inserted. When @ident is "", the
                                ' identificacion check is skipped and an empty string is stored.
                                cmdIns.Parameters.AddWithValue("@nom", nombreAcc)
                                cmdIns.Parameters.AddWithValue("@ident", identAcc)
                                cmdIns.Parameters.AddWithValue("@tel", telAcc)
                                cmdIns.Parameters.AddWithValue("@dir", dirAcc)
                                cmdIns.Parameters.AddWithValue("@anexo", anexoAcc)
                                cmdIns.Parameters.AddWithValue("@correo", correoAcc)
                                cmdIns.Parameters.AddWithValue("@cumple", fechaAccIso)
                                ' ExecuteNonQuery returns 0 when either NOT EXISTS fails, so
                                ' Insertados counts only rows actually added.
                                If cmdIns.ExecuteNonQuery() > 0 Then r.Insertados += 1
                            End Using
                        End If
                    Next
                    ' Reached only after every row ran without an exception.
                    tx.Commit()
                End Using
            End Using

            r.Ok = True
            Return r

        Catch ex As Exception
            ' Ok stays False here. The Using blocks have already closed both connections and
            ' discarded the uncommitted transaction.
            r.ErrorMsg = ex.Message
            Return r
        End Try
    End Function

    Private Shared Sub BuscarLocal(conn As SQLiteConnection, tx As SQLiteTransaction, whereClause As String, valor As String,
                                    ByRef id As Integer, ByRef identificacion As String)
        Using cmd As New SQLiteCommand($"SELECT id, TRIM(COALESCE(identificacion,'')) FROM clientes WHERE {whereClause} " &
                                       "AND COALESCE(activo,1) = 1 LIMIT 1", conn, tx)
            ' Trimming @v mirrors the TRIM on the column, so " 555-1234 " matches a stored
            ' "555-1234".
            cmd.Parameters.AddWithValue("@v", valor.Trim())
            Using rd As SQLiteDataReader = cmd.ExecuteReader()
                If rd.Read() Then
                    ' An id beyond the Int32 range throws here and aborts the whole run.
                    id = Convert.ToInt32(rd(0))
                    identificacion = Convert.ToString(rd(1))
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the value as trimmed text, or "" when the column is absent, the value is null or
    ''' reading throws, so callers only test for "".
    ''' </summary>
    Private Shared Function Col(dt As DataTable, dr As DataRow, nombre As String) As String
        Try
            If Not dt.Columns.Contains(nombre) Then Return ""
            Dim o As Object = dr(nombre)
            If o Is Nothing OrElse IsDBNull(o) Then Return ""
            Return o.ToString().Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function FechaIso(raw As String) As String
        If String.IsNullOrWhiteSpace(raw) Then Return ""
        Dim d As DateTime
        ' Parses with the current culture. Unparseable text and any year of 1901 or earlier give
        ' "", otherwise only the date part is kept: 1980-03-15 10:00 yields "1980-03-15".
        If DateTime.TryParse(raw, d) AndAlso d.Year > 1901 Then Return d.ToString("yyyy-MM-dd")
        Return ""
    End Function

End Class
