Imports System.Data.SQLite

''' <summary>
''' Sync de los grupos de conteo desde el Panel.
'''
''' Un GRUPO DE CONTEO es una Categoria (Rol = "grupo") del Panel: una lista
''' con nombre para tomar inventario. El Panel es la fuente de verdad; la app
''' es espejo.
'''
''' DOWN (Panel -> Callavia): "upsert por id de Panel":
'''   - si el local ya tiene esa categoria (Rol="grupo") se ACTUALIZA;
'''   - si no, se CREA con el mismo id, para conservar el mapeo Panel<->Callavia.
''' </summary>
Public NotInheritable Class GruposConteoSyncService

    Private Sub New()
    End Sub

    Public NotInheritable Class SyncResult
        Public Property Ok As Boolean
        Public Property TotalRemotos As Integer
        Public Property Creados As Integer
        Public Property Actualizados As Integer

        ''' <summary>
        ''' Un GRUPO del Panel llego con un id que en Callavia ya pertenecia a
        ''' otra categoria (no-grupo): el grupo no se crea para proteger la
        ''' categoria local.
        ''' </summary>
        Public Property Conflictos As Integer
        Public Property ErrorMsg As String = ""

        ''' <summary>
        ''' MapaPanelALocal: idPanel -> idLocal. Se llena con TODOS los grupos
        ''' bajados, sean creados o actualizados (idLocal == id de Panel,
        ''' porque se hizo upsert con el mismo id).
        ''' </summary>
        Public ReadOnly Property MapaPanelALocal As Dictionary(Of Integer, Integer) =
            New Dictionary(Of Integer, Integer)()

        Public Function Resumen() As String
            If Not Ok Then Return $"No se pudieron bajar los grupos de conteo: {ErrorMsg}"
            Dim colision As String = If(Conflictos > 0, $", COLISION ids {Conflictos} (revisar)", "")
            Return $"Grupos de conteo del Panel: {TotalRemotos} (creados {Creados}, actualizados {Actualizados}{colision})"
        End Function
    End Class

    Public Shared Async Function SincronizarAsync(businessId As String) As Task(Of SyncResult)
        Dim res As New SyncResult()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then
                res.ErrorMsg = "El negocio no esta configurado (Business_Id vacio)."
                Return res
            End If

            ' 1. Bajar todos los grupos con Rol="grupo".
            Dim remotos As List(Of CategoriaItem) =
                Await CategoriasApiClient.Instance.ListarAsync(CategoriaRol.Grupo)
            If remotos Is Nothing Then
                res.ErrorMsg = "No se pudieron descargar los grupos del Panel " &
                               "(endpoint no disponible o sin conexion)."
                Return res
            End If
            res.TotalRemotos = remotos.Count

            ' 2. Aplicar al SQLite local en una transaccion.
            Dim connString As String = ObtenerConnStringSQLite()
            If String.IsNullOrEmpty(connString) Then
                res.ErrorMsg = "La base local SQLite no esta disponible."
                Return res
            End If

            Using conn As New SQLiteConnection(connString)
                conn.Open()
                Using tx As SQLiteTransaction = conn.BeginTransaction()
                    For Each g As CategoriaItem In remotos
                        ' Items that are null or have a blank name are skipped silently. They
                        ' still count in TotalRemotos, so TotalRemotos can exceed Creados +
                        ' Actualizados + Conflictos.
                        If g Is Nothing OrElse String.IsNullOrWhiteSpace(g.Nombre) Then Continue For
                        Dim idLocal As Integer = UpsertGrupoConIdPanel(conn, tx, g, res)
                        ' Only updated or created groups are mapped; a collision returns 0 and
                        ' stays out of the map. A repeated Panel id is updated on its second pass,
                        ' so it counts twice in Actualizados but keeps one map entry.
                        If idLocal > 0 Then res.MapaPanelALocal(g.Id) = idLocal
                    Next
                    ' Commit happens only after every group is applied. An exception before this
                    ' disposes the transaction uncommitted, so all rows roll back together.
                    tx.Commit()
                End Using
            End Using

            res.Ok = True
        Catch ex As Exception
            ' Counters and MapaPanelALocal may still hold values from rows that were rolled back,
            ' so read them only when Ok is True.
            res.Ok = False
            res.ErrorMsg = ex.Message
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Upsert de un grupo en la tabla categorias, preservando el id del Panel.
    ''' Devuelve el id local del grupo (== id del Panel), o 0 si hubo
    ''' colision con una categoria local.
    ''' </summary>
    Private Shared Function UpsertGrupoConIdPanel(conn As SQLiteConnection,
                                              tx As SQLiteTransaction,
                                              g As CategoriaItem,
                                              res As SyncResult) As Integer
        ' Colision de ids: si un grupo del Panel cae sobre el id de una
        ' categoria LOCAL (no-grupo) no se sobreescribe: se deja el grupo sin
        ' reflejar y se cuenta en Conflictos para revisar a mano.
        Dim rolLocal As Object
        Using selCmd As New SQLiteCommand(
            "SELECT rol FROM categorias WHERE id = @id LIMIT 1", conn, tx)
            selCmd.Parameters.AddWithValue("@id", g.Id)
            rolLocal = selCmd.ExecuteScalar()
        End Using
        ' No row comes back as Nothing, so any existing row, even one with a null rol, reaches the
        ' update or collision branch. Only a missing row goes to the INSERT.
        If rolLocal IsNot Nothing Then
            ' The comparison ignores case, so a local rol of "Grupo" is also treated as a group
            ' and updated.
            If String.Equals(Convert.ToString(rolLocal), "grupo",
                             StringComparison.OrdinalIgnoreCase) Then
                ' An empty or Nothing value from the Panel keeps the local one. For example, Color
                ' Nothing becomes "", NULLIF turns that into NULL, and COALESCE keeps the stored
                ' color. Nombre, orden_ux and activo are always overwritten.
                Using updCmd As New SQLiteCommand(
                    "UPDATE categorias SET nombre = @n, " &
                    "tipo = COALESCE(NULLIF(@tipo, ''), tipo), " &
                    "impresora = COALESCE(NULLIF(@imp, ''), impresora), " &
                    "orden_ux = @orden, " &
                    "color = COALESCE(NULLIF(@color, ''), color), " &
                    "icono = COALESCE(NULLIF(@icono, ''), icono), " &
                    "activo = @activo WHERE id = @id", conn, tx)
                    updCmd.Parameters.AddWithValue("@n", g.Nombre)
                    updCmd.Parameters.AddWithValue("@tipo", If(g.Tipo, ""))
                    updCmd.Parameters.AddWithValue("@imp", If(g.Impresora, ""))
                    updCmd.Parameters.AddWithValue("@orden", g.OrdenUx)
                    updCmd.Parameters.AddWithValue("@color", If(g.Color, ""))
                    updCmd.Parameters.AddWithValue("@icono", If(g.Icono, ""))
                    updCmd.Parameters.AddWithValue("@activo", If(g.Activo, 1, 0))
                    updCmd.Parameters.AddWithValue("@id", g.Id)
                    updCmd.ExecuteNonQuery()
                End Using
                res.Actualizados += 1
                Return g.Id
            End If
            ' The non-group category is left untouched, and the group is not created.
            res.Conflictos += 1
            Return 0
        End If

        Using insCmd As New SQLiteCommand(
            "INSERT INTO categorias (id, nombre, rol, tipo, impresora, orden_ux, " &
            "color, icono, activo) VALUES (@id, @n, 'grupo', @tipo, @imp, @orden, " &
            "@color, @icono, @activo)", conn, tx)
            insCmd.Parameters.AddWithValue("@id", g.Id)
            insCmd.Parameters.AddWithValue("@n", g.Nombre)
            insCmd.Parameters.AddWithValue("@tipo", If(g.Tipo, ""))
            insCmd.Parameters.AddWithValue("@imp", If(g.Impresora, ""))
            insCmd.Parameters.AddWithValue("@orden", g.OrdenUx)
            insCmd.Parameters.AddWithValue("@color", If(g.Color, ""))
            insCmd.Parameters.AddWithValue("@icono", If(g.Icono, ""))
            insCmd.Parameters.AddWithValue("@activo", If(g.Activo, 1, 0))
            insCmd.ExecuteNonQuery()
        End Using
        res.Creados += 1
        Return g.Id
    End Function

    ''' <summary>
    ''' Returns "" when the data service is not SQLite or lookup throws; the caller treats that as
    ''' no local database.
    ''' </summary>
    Private Shared Function ObtenerConnStringSQLite() As String
        Try
            Dim sqliteService = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
            If sqliteService IsNot Nothing Then Return sqliteService.ConnectionString
        Catch ex As Exception
            ' continuar
        End Try
        Return ""
    End Function

End Class
