Imports System.Data

''' <summary>
''' Helper para validar permisos V15 antes de ejecutar acciones.
''' Consulta la DB y cachea el rol minimo por codigo.
''' Si el rol actual no cumple, muestra mensaje y devuelve False.
''' </summary>
Public Module PermisosV15Helper

    Private _cacheRolMinimo As Dictionary(Of String, String) = Nothing

    ' Mapeo de rol textual a nivel numerico para comparacion rapida.
    ' Mas alto = mas poder.
    Private ReadOnly _jerarquiaRol As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"Propietario", 6},
        {"Admin", 5},
        {"Administrador", 5},
        {"Gerente", 4},
        {"Supervisor", 3},
        {"Cajero", 2},
        {"Caja", 2},
        {"Operador", 1},
        {"Empleado", 1},
        {"Visualizador", 0},
        {"Basico", 0}
    }

    ''' <summary>
    ''' Verifica si el usuario actual puede ejecutar la accion con el codigo dado.
    ''' Si no, muestra MsgBox y devuelve False. El caller debe abortar con Return.
    ''' </summary>
    Public Function RequierePermisoV15(codigo As String, Optional mostrarMsg As Boolean = True) As Boolean
        ' A blank code is always allowed without touching the database or the cache.
        If String.IsNullOrWhiteSpace(codigo) Then Return True ' no hay codigo = sin restriccion

        Dim rolMinimo = ResolverRolMinimo(codigo)
        If String.IsNullOrWhiteSpace(rolMinimo) OrElse Not _jerarquiaRol.ContainsKey(rolMinimo.Trim()) Then rolMinimo = "Admin"
        Dim rolActual = ResolverRolUsuarioActual()
        Dim nivelMinimo = NivelDeRol(rolMinimo)
        Dim nivelActual = NivelDeRol(rolActual)

        ' An equal level passes. For example, Supervisor (3) meets a minimum of Supervisor but not
        ' Gerente (4).
        If nivelActual >= nivelMinimo Then Return True

        If mostrarMsg Then
            MsgBox("Sin permisos para esta accion." & vbCrLf & vbCrLf &
                   $"Permiso requerido: {codigo}" & vbCrLf &
                   $"Rol minimo: {rolMinimo}" & vbCrLf &
                   $"Tu rol actual: {rolActual}",
                   MsgBoxStyle.Exclamation, "Acceso denegado")
        End If
        Return False
    End Function

    Private Function ResolverRolMinimo(codigo As String) As String
        ' A cache miss reloads the whole table, so a code absent from permisos_v15 triggers a
        ' query on every call.
        If _cacheRolMinimo IsNot Nothing AndAlso _cacheRolMinimo.ContainsKey(codigo) Then
            Return _cacheRolMinimo(codigo)
        End If

        ' Cargar cache
        CargarCachePermisos()

        ' A code still missing after a reload requires "Admin" (level 5), so only Admin,
        ' Administrador and Propietario pass it.
        If _cacheRolMinimo IsNot Nothing AndAlso _cacheRolMinimo.ContainsKey(codigo) Then
            Return _cacheRolMinimo(codigo)
        End If

        ' Si no esta en la tabla, por defecto: solo Admin
        Return "Admin"
    End Function

    Private Sub CargarCachePermisos()
        Try
            ' The dictionary is replaced before loading. If the service is unavailable or the
            ' query throws, it stays empty rather than Nothing, and every later lookup reloads it.
            _cacheRolMinimo = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim service As IV15DataService = V15DataServiceFactory.GetService()
            If service Is Nothing OrElse Not service.IsAvailable Then Return

            Dim dt = service.ExecuteQuery("SELECT codigo, rol_minimo FROM permisos_v15")
            If dt Is Nothing Then Return

            For Each row As DataRow In dt.Rows
                Dim codigo = Convert.ToString(row("codigo"))
                Dim rolMinimo = Convert.ToString(row("rol_minimo"))
                If Not String.IsNullOrWhiteSpace(codigo) Then
                    ' Keys compare case-insensitively. A later row with the same code overwrites
                    ' the earlier one.
                    _cacheRolMinimo(codigo) = rolMinimo
                End If
            Next
        Catch ex As Exception
            ' Silencio. Si no se puede cargar, el caller usara el default Admin.
        End Try
    End Sub

    Private Function ResolverRolUsuarioActual() As String
        Try
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso
               Variables_Generales.Usuario_Permisos.Rows.Count > 0 AndAlso
               Variables_Generales.Usuario_Permisos.Columns.Contains("Rol") Then
                ' Only the first row's Rol is read. Surrounding spaces are trimmed before the
                ' hierarchy lookup.
                Dim v = Variables_Generales.Usuario_Permisos.Rows(0)("Rol")
                If v IsNot Nothing AndAlso v IsNot DBNull.Value Then
                    Return Convert.ToString(v).Trim()
                End If
            End If
        Catch
        End Try
        ' With no session role, the user ranks as Visualizador (0) and passes only codes whose
        ' minimum maps to 0.
        Return "Visualizador"
    End Function

    Private Function NivelDeRol(rol As String) As Integer
        If String.IsNullOrWhiteSpace(rol) Then Return 0
        Dim nivel As Integer
        ' Both sides go through this lookup. An unknown user role ranks 0; an empty or
        ' unrecognized rol_minimo text is replaced by "Admin" before it gets here.
        If _jerarquiaRol.TryGetValue(rol.Trim(), nivel) Then Return nivel
        Return 0 ' rol desconocido = minimo poder
    End Function

    ''' <summary>Limpia el cache de permisos. Llamar al cambiar de usuario.</summary>
    Public Sub LimpiarCache()
        ' Nothing forces the next lookup to reload from permisos_v15.
        _cacheRolMinimo = Nothing
    End Sub

End Module
