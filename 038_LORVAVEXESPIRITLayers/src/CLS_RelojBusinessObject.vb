''' <summary>
''' The clock's business object (its callers are 060's screens, 030 and
''' HandPunchBusinessObject). Reads go straight to CLS_RelojDataObject. A punch becomes a check-in (Tipo 1) or a
''' check-out (Tipo 2) of the worker's last open check-in:
''' - the last punch recorded for the worker in his company (dbTBCHECA) is a check-in, and the new punch comes
'''   no later than HorasCorte hours after it: check-out, with that check-in's Secuencia and FechaOrigen (the
'''   dbTBCHECADAS row of the pair is found by worker and Secuencia);
''' - otherwise: check-in, Secuencia one above the last one (1 for the first punch), FechaOrigen = the punch.
''' The Ex forms skip (return Nothing) a punch that is not later than the last one recorded, so a file loaded
''' twice is not recorded twice; Ex2 takes the type from the caller (1 in, 2 out).
''' </summary>
Public Class CLS_RelojBusinessObject

    Private m_RelojDAO As New CLS_RelojDataObject
    Private m_Trabajadores As New List(Of CLS_TrabajadorInfo)

    ''' <summary>Workers loaded by the caller (GetTrabajadoresVigentes) that GetTrabajadorByClave looks in.</summary>
    Public Property Trabajadores() As List(Of CLS_TrabajadorInfo)
        Get
            Return m_Trabajadores
        End Get
        Set(ByVal value As List(Of CLS_TrabajadorInfo))
            m_Trabajadores = value
        End Set
    End Property

#Region "Consultar"

    Public Function GetTrabTBCHECA() As DataTable
        Return m_RelojDAO.GetTrabTBCHECA()
    End Function

    Public Function DeleteTrabTBCHECA(ByVal IdReg As Integer) As Integer
        Return m_RelojDAO.DeleteTrabTBCHECA(IdReg)
    End Function

    Public Function GetCatalogoLectores() As DataTable
        Return m_RelojDAO.GetCatalogoLectores()
    End Function

    Public Function GetConfiguracionRelojByClave(ByVal ClaveReloj As String) As CLS_RelojInfo
        Return m_RelojDAO.GetConfiguracionReloj(ClaveReloj)
    End Function

    Public Function GetConfiguracionesRelojActivos(ByVal Estado As String) As DataTable
        Return m_RelojDAO.GetConfiguracionesRelojActivos(Estado)
    End Function

    Public Function GrabaRelojSeleccionado(ByVal CveRel As String) As DataTable
        Return m_RelojDAO.GrabaRelojSeleccionado(CveRel)
    End Function

    ''' <summary>The worker with this key if he is active and has started (never Nothing; empty when none).</summary>
    Public Function GetTrabajadoresVigentes(ByVal ClaveTrabajador As String) As List(Of CLS_TrabajadorInfo)
        Return m_RelojDAO.GetTrabajadoresActivos(ClaveTrabajador)
    End Function

    ''' <summary>The loaded worker (Trabajadores) with this key, or Nothing.</summary>
    Public Function GetTrabajadorByClave(ByVal ClaveTrabajador As String) As CLS_TrabajadorInfo
        If m_Trabajadores Is Nothing OrElse ClaveTrabajador Is Nothing Then Return Nothing
        Return m_Trabajadores.Find(Function(t) t.Clave IsNot Nothing AndAlso t.Clave.Trim = ClaveTrabajador.Trim)
    End Function

    ''' <summary>Clock key stored as this station's clock (dtRELOJSEL), or "" when none.</summary>
    Public Function GetRelojSeleccionado() As String
        Dim dt As DataTable = m_RelojDAO.GetRelojSeleccionado()
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("CLAVE")) Then Return ""
        Return dt.Rows(0)("CLAVE").ToString.Trim
    End Function

    Public Function GrabaRelojSelActivo(ByVal CveRel As String, ByVal Valor As String, ByVal NombrePc As String) As DataTable
        Return m_RelojDAO.GrabaRelojSelActivo(CveRel, Valor, NombrePc)
    End Function

    Public Function GetMovimientosDiaRelojChecador(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable
        Return m_RelojDAO.GetMovimientosDiaRelojChecador(ClaveReloj, MostrarRegistros)
    End Function

    Public Function GetLastCheckInCkeckOut() As DataTable
        Return m_RelojDAO.GetLastCheckInCkeckOut()
    End Function

    Public Function GetLastCheckInCkeckOutByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As CLS_ChecadaInfo
        Return m_RelojDAO.GetLastCheckInCkeckOutByTrabajador(TrabajadorInfo)
    End Function

    Public Function GetPersonalMessageByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As String
        Return m_RelojDAO.GetPersonalMessageByTrabajador(TrabajadorInfo)
    End Function

    Public Function GetLastContratosTable(ByVal CveTrab As String) As DataTable
        Return m_RelojDAO.GetLastContratosTable(CveTrab)
    End Function

#End Region

#Region "Configuracion"

    Public Function GetConfiguracionesReloj() As DataTable
        Return m_RelojDAO.GetConfiguracionesReloj()
    End Function

    Public Function GetEmpresasReloj() As DataTable
        Return m_RelojDAO.GetEmpresasReloj()
    End Function

    Public Function GetConfiguracionRelojByEmpresa(ByVal Empresa As String, ByVal ClaveReloj As String) As CLS_RelojInfo
        Return m_RelojDAO.GetConfiguracionRelojByEmpresa(Empresa, ClaveReloj)
    End Function

    Public Function GetExisteClave(ByVal Empresa As String, ByVal ClaveReloj As String) As Boolean
        Return m_RelojDAO.GetExisteClave(Empresa, ClaveReloj)
    End Function

    Public Function GetSumaRegistros(ByVal RelojId As Integer) As Integer
        Return m_RelojDAO.GetSumaRegistros(RelojId)
    End Function

    Public Function InsertConfiguracion(ByVal RelojInfo As CLS_RelojInfo) As Integer
        Return m_RelojDAO.InsertConfiguracion(RelojInfo)
    End Function

    Public Function UpdateConfiguracion(ByVal RelojInfo As CLS_RelojInfo) As Integer
        Return m_RelojDAO.UpdateConfiguracion(RelojInfo)
    End Function

    Public Function DeleteConfiguracionByEmpresa(ByVal Empresa As String, ByVal RelojId As Integer) As Integer
        Return m_RelojDAO.DeleteConfiguracionByEmpresa(Empresa, RelojId)
    End Function

#End Region

#Region "Mensajes personales"

    Public Function GetMensajesPersonales(ByVal ClaveTrabajador As String) As DataTable
        Return m_RelojDAO.GetMensajesPersonales(ClaveTrabajador)
    End Function

    Public Function InsertMensajePersonal(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Asunto As String, ByVal Mensaje As String, ByVal Estatus As Boolean, ByVal Usuario As String) As Integer
        Return m_RelojDAO.InsertMensajePersonal(TrabajadorInfo, FechaInicial, FechaFinal, Asunto, Mensaje, Estatus, Usuario)
    End Function

    Public Function DeleteMensajePersonal(ByVal IdMensaje As Integer) As Integer
        Return m_RelojDAO.DeleteMensajePersonal(IdMensaje)
    End Function

#End Region

#Region "Checadas"

    ''' <summary>
    ''' Next punch of the worker at Fecha. ModeloLector, Origen, FechaCaptura and Autoriza are taken as the callers send
    ''' them; only Autoriza is recorded.
    ''' </summary>
    Public Function GetNextCheckInCheckOut(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HorasCorte As Integer, ByVal Fecha As DateTime, ByVal ModeloLector As Integer, ByVal Origen As Integer, ByVal FechaCaptura As DateTime, ByVal Autoriza As String) As CLS_ChecadaInfo
        Dim ultima As CLS_ChecadaInfo = m_RelojDAO.GetLastCheckInCkeckOutByTrabajador(TrabajadorInfo)
        Dim tipo As Integer = 1
        If ultima IsNot Nothing AndAlso ultima.Tipo = 1 AndAlso Fecha >= ultima.Fecha AndAlso Fecha <= ultima.Fecha.AddHours(HorasCorte) Then tipo = 2
        Dim checada As CLS_ChecadaInfo = NuevaChecada(TrabajadorInfo, Fecha, tipo, ultima)
        checada.Autoriza = If(Autoriza, "")
        Return checada
    End Function

    ''' <summary>As GetNextCheckInCheckOut; Nothing when the punch is not later than the worker's last one.</summary>
    Public Function GetNextCheckInCheckOutEx(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HorasCorte As Integer, ByVal Fecha As DateTime, ByVal ModeloLector As Integer, ByVal Origen As Integer) As CLS_ChecadaInfo
        Dim ultima As CLS_ChecadaInfo = m_RelojDAO.GetLastCheckInCkeckOutByTrabajador(TrabajadorInfo)
        If ultima IsNot Nothing AndAlso Fecha <= ultima.Fecha Then Return Nothing
        Dim tipo As Integer = 1
        If ultima IsNot Nothing AndAlso ultima.Tipo = 1 AndAlso Fecha <= ultima.Fecha.AddHours(HorasCorte) Then tipo = 2
        Return NuevaChecada(TrabajadorInfo, Fecha, tipo, ultima)
    End Function

    ''' <summary>As GetNextCheckInCheckOutEx with the type given by the reader (1 check-in, 2 check-out).</summary>
    Public Function GetNextCheckInCheckOutEx2(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HorasCorte As Integer, ByVal Fecha As DateTime, ByVal ModeloLector As Integer, ByVal Origen As Integer, ByVal Tipo As Integer) As CLS_ChecadaInfo
        Dim ultima As CLS_ChecadaInfo = m_RelojDAO.GetLastCheckInCkeckOutByTrabajador(TrabajadorInfo)
        If ultima IsNot Nothing AndAlso Fecha <= ultima.Fecha Then Return Nothing
        Return NuevaChecada(TrabajadorInfo, Fecha, Tipo, ultima)
    End Function

    Private Function NuevaChecada(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal Fecha As DateTime, ByVal Tipo As Integer, ByVal Ultima As CLS_ChecadaInfo) As CLS_ChecadaInfo
        Dim checada As New CLS_ChecadaInfo()
        checada.ClaveTrabajador = If(TrabajadorInfo.Clave, "").Trim
        checada.ClaveEmpresa = If(TrabajadorInfo.ClaveCompania, "")
        checada.ClaveTurno = If(TrabajadorInfo.ClaveTurno, "")
        checada.Fecha = Fecha
        checada.Hora = Fecha.ToString("HH:mm:ss")
        checada.Tipo = Tipo
        If Tipo = 2 AndAlso Ultima IsNot Nothing AndAlso Ultima.Tipo = 1 Then
            ' Check-out of the open check-in: same pair, same working day.
            checada.Secuencia = Ultima.Secuencia
            checada.FechaOrigen = Ultima.FechaOrigen
        ElseIf Tipo = 2 Then
            ' A check-out without an open check-in keeps the last sequence; its pair row is not found.
            checada.Secuencia = If(Ultima Is Nothing, 0, Ultima.Secuencia)
            checada.FechaOrigen = Fecha
        Else
            checada.Secuencia = If(Ultima Is Nothing, 0, Ultima.Secuencia) + 1
            checada.FechaOrigen = Fecha
        End If
        Return checada
    End Function

    ''' <summary>
    ''' Records the punch in dbTBCHECA and its pair in dbTBCHECADAS (a check-in opens the row, a check-out fills
    ''' it). Returns the rows written to dbTBCHECA.
    ''' </summary>
    Public Function ExecuteCheckInOrCheckOut(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Dim res As Integer = m_RelojDAO.InsertRegistroChecada(ChecadaInfo)
        If ChecadaInfo.Tipo = 1 Then
            m_RelojDAO.InsertRegistroEntrada(ChecadaInfo)
        Else
            m_RelojDAO.InsertRegistroSalida(ChecadaInfo)
        End If
        Return res
    End Function

#End Region

End Class
