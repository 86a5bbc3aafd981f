' Builds an alert list from cash count (arqueo) records and decides who may see it.
' PuedeVerBandeja reads the role from the first row of the global permissions table and grants
' access only to the listed roles, compared case-insensitively; any failure yields False.
' ObtenerAlertas creates a four-column string table and fills it through DetectarArqueosRepetidos
' when the data service is available. It turns exceptions into a single error row and returns the
' rows sorted by date, newest first.
Option Strict On
Option Explicit On

Public Module NotificacionesPropietarioService

    ''' <summary>
    ''' A date and register pair is reported once it reaches this many counts, so with 2 a register
    ''' counted twice on one date raises an alert.
    ''' </summary>
    Private Const ARQUEOS_SOSPECHOSOS_POR_DIA As Integer = 2
    Private ReadOnly ROLES_CON_ACCESO As String() = {"Propietario", "Admin", "Administrador"}

    Public Function PuedeVerBandeja() As Boolean
        Try
            If Variables_Generales.Usuario_Permisos Is Nothing OrElse Variables_Generales.Usuario_Permisos.Rows.Count = 0 Then
                Return False
            End If

            If Not Variables_Generales.Usuario_Permisos.Columns.Contains("Rol") Then
                Return False
            End If

            ' Only the first permissions row is consulted, and surrounding whitespace in the role
            ' is ignored.
            Dim rol = Convert.ToString(Variables_Generales.Usuario_Permisos.Rows(0)("Rol")).Trim()
            For Each r In ROLES_CON_ACCESO
                If String.Equals(rol, r, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        Catch
        End Try
        Return False
    End Function

    Public Function ObtenerAlertas(Optional ByVal diasAtras As Integer = 30) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Fecha", GetType(String))
        dt.Columns.Add("Tipo", GetType(String))
        dt.Columns.Add("Alerta", GetType(String))
        dt.Columns.Add("Detalle", GetType(String))

        Try
            Dim svc = V15DataServiceFactory.GetService()
            ' A missing or unavailable service returns the empty table with its columns and no
            ' error row.
            If svc Is Nothing OrElse Not svc.IsAvailable Then Return dt

            DetectarArqueosRepetidos(svc, dt, diasAtras)
        Catch ex As Exception
            dt.Rows.Add(String.Empty, "Error", "No se pudieron obtener las alertas", ex.Message)
        End Try

        Try
            Dim v = dt.DefaultView
            ' Fecha is a string column, so this sort compares text, not dates.
            v.Sort = "Fecha DESC"
            Return v.ToTable()
        Catch
            Return dt
        End Try
    End Function

    Private Sub DetectarArqueosRepetidos(ByVal svc As IV15DataService, ByVal dt As DataTable, ByVal diasAtras As Integer)
        ' The window starts diasAtras days before today in local time, so 30 keeps the last 30
        ' days plus today. Blank or null registers are grouped as '(sin caja)'.
        Dim sql As String =
            "SELECT a.fecha AS fecha, COALESCE(NULLIF(TRIM(a.caja),''),'(sin caja)') AS caja, COUNT(*) AS veces, " &
            "COALESCE(GROUP_CONCAT(COALESCE(NULLIF(TRIM(a.hora),''),'--'), ', '),'') AS horas, " &
            "COALESCE((SELECT GROUP_CONCAT(DISTINCT u.nombre) " &
            "FROM usuarios u " &
            "          WHERE u.id IN (SELECT a2.usuario_id FROM arqueos a2 " &
            "                          WHERE a2.fecha = a.fecha AND COALESCE(a2.caja,'') = COALESCE(a.caja,''))),'') AS usuarios " &
            "FROM arqueos a " &
            String.Format("WHERE date(a.fecha) >= date('now','localtime','-{0} day') ", diasAtras) &
            "GROUP BY a.fecha, COALESCE(NULLIF(TRIM(a.caja),''),'(sin caja)') " &
            String.Format("HAVING COUNT(*) >= {0} ", ARQUEOS_SOSPECHOSOS_POR_DIA) &
            "ORDER BY a.fecha DESC"

        Dim dtArq = svc.ExecuteQuery(sql)
        If dtArq IsNot Nothing Then
            For Each r As DataRow In dtArq.Rows
                Dim veces As Integer = Convert.ToInt32(r("veces"))
                Dim caja = Convert.ToString(r("caja"))
                Dim horas = Convert.ToString(r("horas"))
                Dim usuarios = Convert.ToString(r("usuarios"))

                Dim detail = $"Horas: {horas}"
                ' The user segment is appended only when the subquery found names.
                If Not String.IsNullOrWhiteSpace(usuarios) Then
                    detail &= $"   |   Usuarios: {usuarios}"
                End If

                dt.Rows.Add(Convert.ToString(r("fecha")), "Arqueo repetido", $"{veces} arqueos en {caja}", detail)
            Next
        End If
    End Sub

End Module
