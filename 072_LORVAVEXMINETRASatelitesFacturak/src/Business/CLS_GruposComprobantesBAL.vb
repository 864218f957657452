Namespace Business
    ''' <summary>
    ''' Grupos de comprobantes por UUID (p. ej. los recibos de nómina que respaldan una póliza contable).
    ''' </summary>
    Public Class CLS_GruposComprobantesBAL

        Private ReadOnly GruposDAL As New DataLayer.CLS_GruposComprobantesDAL

        ''' <summary>
        ''' El grupo que reúne los comprobantes de cadenaFacturas (UUID) en el proyecto Guardata dado, como
        ''' "IdGrupo|mensaje". Con IdGrupo &gt; 0 de un grupo existente le añade los UUID que aún no tiene; si no,
        ''' devuelve el grupo del proyecto que ya tiene exactamente esos UUID, o crea uno con NombreGrupo y
        ''' DescripcionGrupo. Si falla, o no hay UUID, devuelve "-1|motivo".
        ''' </summary>
        Public Function ObtenerGrupoUUIDByUUID(ByVal IdGrupo As Integer, ByVal NombreGrupo As String, ByVal DescripcionGrupo As String,
                                               ByVal cadenaFacturas As List(Of String), ByVal IdGuardataProject As Integer) As String
            Try
                Dim UUIDs As List(Of String) = UUIDsUnicos(cadenaFacturas)
                If UUIDs.Count = 0 Then Return "-1|No hay comprobantes (UUID) para agrupar."

                If IdGrupo > 0 AndAlso GruposDAL.ExisteGrupo(IdGrupo) Then
                    Dim Existentes As New HashSet(Of String)(GruposDAL.GetUUIDs(IdGrupo), StringComparer.OrdinalIgnoreCase)
                    Dim Nuevos As List(Of String) = UUIDs.Where(Function(u) Not Existentes.Contains(u)).ToList()
                    GruposDAL.AddUUIDs(IdGrupo, Nuevos)
                    Return String.Format("{0}|Grupo actualizado: {1} comprobantes añadidos.", IdGrupo, Nuevos.Count)
                End If

                Dim Buscados As New HashSet(Of String)(UUIDs, StringComparer.OrdinalIgnoreCase)
                For Each Grupo As KeyValuePair(Of Integer, List(Of String)) In GruposDAL.GetUUIDsPorGrupo(IdGuardataProject)
                    If Buscados.SetEquals(Grupo.Value) Then
                        Return String.Format("{0}|Grupo existente.", Grupo.Key)
                    End If
                Next

                Dim IdNuevo As Integer = GruposDAL.InsertGrupo(NombreGrupo, DescripcionGrupo, IdGuardataProject, UUIDs)
                Return String.Format("{0}|Grupo creado con {1} comprobantes.", IdNuevo, UUIDs.Count)
            Catch ex As Exception
                Return String.Format("-1|ObtenerGrupoUUIDByUUID: {0}", ex.Message)
            End Try
        End Function

        ''' <summary>Los UUID sin blancos, vacíos ni repetidos (sin distinguir mayúsculas), en su orden.</summary>
        Private Shared Function UUIDsUnicos(ByVal cadenaFacturas As List(Of String)) As List(Of String)
            Dim Lista As New List(Of String)
            If cadenaFacturas Is Nothing Then Return Lista
            Dim Vistos As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each UUID As String In cadenaFacturas
                If Not String.IsNullOrWhiteSpace(UUID) AndAlso Vistos.Add(UUID.Trim) Then Lista.Add(UUID.Trim)
            Next
            Return Lista
        End Function

    End Class
End Namespace
