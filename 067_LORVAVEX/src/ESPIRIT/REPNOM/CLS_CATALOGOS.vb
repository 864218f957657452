' Runs stored procedures in the system database for the payroll report screens, adding to the
' catalog functions inherited from REPRH.CLS_CATALOGOS. The instance methods (firmas, UUID
' relation, UUID and póliza queries) read their arguments from the public properties, so a caller
' fills the properties and then calls. The Shared methods take their arguments directly as Object
' values. Every wrapper goes through EjecutaProcedimiento_, which turns Nothing into DBNull, runs
' the procedure on CONN_STRING_SIST and returns a filled DataTable, or shows a message box and
' returns Nothing on any failure. The Sub wrappers discard that table, so their only sign of
' failure is the message.
Imports System.Data.SqlClient

Namespace ESPIRIT.REPNOM
''' <summary>
''' Catálogos de REPNOM: los de 014 (LORVAVEX.ESPIRIT.CLS_CATALOGOS) y los de REPRH (069, que hereda los de 014), más
''' los que sólo piden estas pantallas. Cada función ejecuta en la base del sistema el procedimiento sp_&lt;nombre&gt;_
''' con los valores que la pantalla le pasa, con el nombre de cada uno como parámetro.
''' </summary>
Public Class CLS_CATALOGOS
    Inherits Global.LORVAVEX.ESPIRIT.REPRH.CLS_CATALOGOS

#Region "Propiedades (firmas por empresa, NR720010; relación de UUID, NR990015)"
    ''' <summary>
    ''' These properties are the arguments of the instance methods below. Set them before calling. A
    ''' String left unset is Nothing and reaches the procedure as DBNull. An unset Integer or Double
    ''' is sent as 0, and an unset Date is sent as the default Date value, not as NULL.
    ''' </summary>
    Public Property Empresa As String
    Public Property Titulo1 As String
    Public Property Titulo2 As String
    Public Property Titulo3 As String
    Public Property Titulo4 As String
    Public Property Raya1 As String
    Public Property Raya2 As String
    Public Property Raya3 As String
    Public Property Raya4 As String
    Public Property Subt1A As String
    Public Property Subt2A As String
    Public Property Subt3A As String
    Public Property Subt4A As String
    Public Property Subt1B As String
    Public Property Subt2B As String
    Public Property Subt3B As String
    Public Property Subt4B As String
    ''' <summary>
    ''' Consulta is shared by ConsultaUUID and PolizaUUID. A value set for one query stays on the
    ''' instance and is sent to the other if that one is called next.
    ''' </summary>
    Public Property Consulta As Integer
    ''' <summary>
    ''' Tipo, Sucursal and Tiponomina are sent by both CargaTmpRelacionUUID and ConsultaUUID.
    ''' </summary>
    Public Property Tipo As String
    Public Property Sucursal As String
    Public Property Tiponomina As String
    ''' <summary>
    ''' Fecha_I and Fecha_F are read only by ConsultaUUID.
    ''' </summary>
    Public Property Fecha_I As Date
    Public Property Fecha_F As Date
    Public Property Empleado As String
    ''' <summary>
    ''' Uuid through FechaCancelado are sent only by CargaTmpRelacionUUID, one row's values per
    ''' call.
    ''' </summary>
    Public Property Uuid As String
    Public Property Subtotal As Double
    Public Property Fecha As Date
    Public Property FechaTimbrado As Date
    Public Property FechaCancelado As Date
    ''' <summary>
    ''' NumPoliza and FecPoliza are read only by PolizaUUID.
    ''' </summary>
    Public Property NumPoliza As String
    Public Property FecPoliza As Date
#End Region

    ''' <summary>
    ''' Guarda los títulos, rayas y subtítulos de firmas de la empresa para la operación (el índice que lee GetFirmasByEmpresa).
    ''' </summary>
    Public Sub ActualizaFirmasByEmpresa()
        ' Sends the Empresa key and the current Operacion together with all sixteen text fields on
        ' every call, so fields the caller did not set reach the procedure as NULL. The returned
        ' table is discarded.
        EjecutaProcedimiento_("ActualizaFirmasByEmpresa", "sp_ActualizaFirmasByEmpresa_",
            New SqlParameter("@CveEmp", Empresa), New SqlParameter("@Opera", Operacion),
            New SqlParameter("@Titulo1", Titulo1), New SqlParameter("@Titulo2", Titulo2), New SqlParameter("@Titulo3", Titulo3), New SqlParameter("@Titulo4", Titulo4),
            New SqlParameter("@Raya1", Raya1), New SqlParameter("@Raya2", Raya2), New SqlParameter("@Raya3", Raya3), New SqlParameter("@Raya4", Raya4),
            New SqlParameter("@Subt1A", Subt1A), New SqlParameter("@Subt2A", Subt2A), New SqlParameter("@Subt3A", Subt3A), New SqlParameter("@Subt4A", Subt4A),
            New SqlParameter("@Subt1B", Subt1B), New SqlParameter("@Subt2B", Subt2B), New SqlParameter("@Subt3B", Subt3B), New SqlParameter("@Subt4B", Subt4B))
    End Sub

    ''' <summary>
    ''' Carga un renglón (Operacion "C") en la relación temporal de UUID, o la vacía (Operacion "B").
    ''' </summary>
    Public Sub CargaTmpRelacionUUID()
        ' Takes the property values at the moment of the call. To load several rows, a caller
        ' changes the properties and calls again for each row. @Periodo is taken from periodo, not
        ' from a property in this region.
        EjecutaProcedimiento_("CargaTmpRelacionUUID", "sp_CargaTmpRelacionUUID_",
            New SqlParameter("@Operacion", Operacion), New SqlParameter("@Tipo", Tipo), New SqlParameter("@Empresa", Empresa),
            New SqlParameter("@Sucursal", Sucursal), New SqlParameter("@Tiponomina", Tiponomina), New SqlParameter("@Periodo", periodo),
            New SqlParameter("@Empleado", Empleado), New SqlParameter("@Uuid", Uuid), New SqlParameter("@Subtotal", Subtotal),
            New SqlParameter("@Fecha", Fecha), New SqlParameter("@FechaTimbrado", FechaTimbrado), New SqlParameter("@FechaCancelado", FechaCancelado))
    End Sub

    ''' <summary>
    ''' Recibos de la empresa, sucursales, nómina y periodo (o fechas de finiquito) para comparar sus UUID.
    ''' </summary>
    Public Function ConsultaUUID() As DataTable
        ' Returns Nothing if the procedure fails, so a caller must test for Nothing before reading
        ' Rows.
        Return EjecutaProcedimiento_("ConsultaUUID", "sp_ConsultaUUID_",
            New SqlParameter("@Consulta", Consulta), New SqlParameter("@Tipo", Tipo), New SqlParameter("@Empresa", Empresa),
            New SqlParameter("@Sucursal", Sucursal), New SqlParameter("@Tiponomina", Tiponomina), New SqlParameter("@Periodo", periodo),
            New SqlParameter("@Fecha_I", Fecha_I), New SqlParameter("@Fecha_F", Fecha_F))
    End Function

    ''' <summary>
    ''' UUID de la póliza contable (número y fecha).
    ''' </summary>
    Public Function PolizaUUID() As DataTable
        ' Only Consulta, NumPoliza and FecPoliza are sent. The empresa, sucursal and date
        ' properties play no part here.
        Return EjecutaProcedimiento_("PolizaUUID", "sp_PolizaUUID_",
            New SqlParameter("@Consulta", Consulta), New SqlParameter("@NumPoliza", NumPoliza), New SqlParameter("@FecPoliza", FecPoliza))
    End Function

    ''' <summary>
    ''' Conceptos de percepción, deducción o ambos (la copia de REPRH); los otros dos filtros no se usan.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosPDC(ByVal Tipo As String, ByVal Filtro As String, ByVal Filtro2 As String) As DataTable
        ' Filtro and Filtro2 are accepted but never forwarded. Only Tipo reaches
        ' ZALBENO.REPRH.CLS_CATALOGOS.GetCatalogoConceptosPDC, so calls that differ only in the
        ' filters return the same result.
        Return Global.LORVAVEX.ZALBENO.REPRH.CLS_CATALOGOS.GetCatalogoConceptosPDC(Tipo)
    End Function

    ''' <summary>
    ''' Los cuatro archivos de recibo (original, copia, y los de pensión).
    ''' </summary>
    Public Shared Overloads Function ActualizaRecibos(ByVal Original As String, ByVal Copia As String, ByVal PensionOriginal As String, ByVal PensionCopia As String) As DataTable
        ' Sends the four names as @RECIBO_ORIGINAL, @RECIBO_COPIA, @RECIBOPEN_ORIGINAL and
        ' @RECIBOPEN_COPIA, in that order. It returns the procedure's table, or Nothing on
        ' failure.
        Return EjecutaProcedimiento_("ActualizaRecibos", "sp_rpt_ActualizaRecibos_",
            New SqlParameter("@RECIBO_ORIGINAL", Original), New SqlParameter("@RECIBO_COPIA", Copia),
            New SqlParameter("@RECIBOPEN_ORIGINAL", PensionOriginal), New SqlParameter("@RECIBOPEN_COPIA", PensionCopia))
    End Function

    ''' <summary>
    ''' El periodo por su clave en el libro de la empresa de la conexión (CLS_PERIODO.GetPeriodoByClaveFromBook_); la
    ''' pantalla pone después el tipo de nómina.
    ''' </summary>
    Public Shared Function GetPeriodoByClaveFromBookEmpresa_(ByVal TipoNomina As Object, ByVal Periodo As String, ByVal CveEmpresa As Object) As CLS_PERIODO
        ' TipoNomina and CveEmpresa are ignored. The lookup depends only on the period key, so two
        ' companies with the same key get the same CLS_PERIODO.
        Return CLS_PERIODO.GetPeriodoByClaveFromBook_(Periodo)
    End Function

    ''' <summary>
    ''' Both keys are Object, so Nothing is allowed and is sent as DBNull.
    ''' </summary>
    Public Shared Function GetCatDivisiones(ByVal CveEmpresa As Object, ByVal CveDivision As Object) As DataTable
        Return EjecutaProcedimiento_("GetCatDivisiones", "sp_GetCatDivisiones_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@CveDivision", CveDivision))
    End Function

    ''' <summary>
    ''' The lists of ejercicios for the company come from three separate procedures: general (here),
    ''' acumulados costos, and acumulados timbrados.
    ''' </summary>
    Public Shared Function GetEjerciciosEmpresa(ByVal CveEmpresa As Object) As DataTable
        Return EjecutaProcedimiento_("GetEjerciciosEmpresa", "sp_GetEjerciciosEmpresa_", New SqlParameter("@CveEmpresa", CveEmpresa))
    End Function

    Public Shared Function GetEjerciciosAcumuladosCostos(ByVal CveEmpresa As Object) As DataTable
        Return EjecutaProcedimiento_("GetEjerciciosAcumuladosCostos", "sp_GetEjerciciosAcumuladosCostos_", New SqlParameter("@CveEmpresa", CveEmpresa))
    End Function

    Public Shared Function GetEjerciciosAcumuladosTimbrados(ByVal CveEmpresa As Object) As DataTable
        Return EjecutaProcedimiento_("GetEjerciciosAcumuladosTimbrados", "sp_GetEjerciciosAcumuladosTimbrados_", New SqlParameter("@CveEmpresa", CveEmpresa))
    End Function

    ''' <summary>
    ''' Returns a plain Boolean, which cannot tell failure apart from "not pending". A failed call
    ''' (Nothing), an empty table and PROCEDE = False all give False.
    ''' </summary>
    Public Shared Function GetCalculoPendienteByPeriodoByGrupo(ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal CveEmpresa As Object, ByVal CveGrupo As Object) As Boolean
        ' Como GetCalculoPendienteByPeriodo: el procedimiento regresa un renglón con PROCEDE.
        Dim Tabla As DataTable = EjecutaProcedimiento_("GetCalculoPendienteByPeriodoByGrupo", "sp_GetCalculoPendienteByPeriodoByGrupo_", New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@CveGrupo", CveGrupo))
        ' Only the first row is read. For example, rows with PROCEDE values True then False give
        ' True, and no rows gives False without reading PROCEDE.
        Return Tabla IsNot Nothing AndAlso Tabla.Rows.Count > 0 AndAlso CBool(Tabla.Rows(0).Item("PROCEDE"))
    End Function

    ''' <summary>
    ''' The ten Object arguments are bound by position to parameters of the same names. Because
    ''' every argument is Object, the compiler does not catch swapped arguments such as FecI and
    ''' FecF.
    ''' </summary>
    Public Shared Overloads Function GetTrabajadoresByPeriodo(ByVal Periodo As Object, ByVal Filtro As Object, ByVal Filtro2 As Object, ByVal Operacion As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal CveEmpresa As Object, ByVal TipoNomina As Object, ByVal Informacion As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresByPeriodo", "sp_GetTrabajadoresByPeriodo_", New SqlParameter("@Periodo", Periodo), New SqlParameter("@Filtro", Filtro), New SqlParameter("@Filtro2", Filtro2), New SqlParameter("@Operacion", Operacion), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Informacion", Informacion))
    End Function

    Public Shared Function GetTrabajadoresByPeriodoCatRec(ByVal Periodo As Object, ByVal Filtro As Object, ByVal Filtro2 As Object, ByVal Operacion As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal CveEmpresa As Object, ByVal TipoNomina As Object, ByVal InfoRecibo As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresByPeriodoCatRec", "sp_GetTrabajadoresByPeriodoCatRec_", New SqlParameter("@Periodo", Periodo), New SqlParameter("@Filtro", Filtro), New SqlParameter("@Filtro2", Filtro2), New SqlParameter("@Operacion", Operacion), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@InfoRecibo", InfoRecibo))
    End Function

    Public Shared Function GetTrabajadoresByPeriodoByGrupo(ByVal Periodo As Object, ByVal Filtro As Object, ByVal Filtro2 As Object, ByVal Operacion As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal CveEmpresa As Object, ByVal TipoNomina As Object, ByVal Informacion As Object, ByVal CveGrupo As Object, ByVal TipoFecha As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresByPeriodoByGrupo", "sp_GetTrabajadoresByPeriodoByGrupo_", New SqlParameter("@Periodo", Periodo), New SqlParameter("@Filtro", Filtro), New SqlParameter("@Filtro2", Filtro2), New SqlParameter("@Operacion", Operacion), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Informacion", Informacion), New SqlParameter("@CveGrupo", CveGrupo), New SqlParameter("@TipoFecha", TipoFecha))
    End Function

    ''' <summary>
    ''' A shorter variant: it sends no Filtro2, TipoNomina or Informacion.
    ''' </summary>
    Public Shared Function GetTrabajadoresByPeriodoCFA(ByVal Periodo As Object, ByVal Filtro As Object, ByVal Operacion As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal CveEmpresa As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresByPeriodoCFA", "sp_GetTrabajadoresByPeriodoCFA_", New SqlParameter("@Periodo", Periodo), New SqlParameter("@Filtro", Filtro), New SqlParameter("@Operacion", Operacion), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@CveEmpresa", CveEmpresa))
    End Function

    Public Shared Function GetTrabajadoresByAcumuladoABM(ByVal CveEmpresa As Object, ByVal Nominas As Object, ByVal Ejercicio As Object, ByVal Acumulado As Object, ByVal SelAcumulado As Object, ByVal Sucursales As Object, ByVal Agrupado As Object, ByVal TiposTrabajador As Object, ByVal Conceptos As Object, ByVal Activo As Object, ByVal Operacion As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresByAcumuladoABM", "sp_GetTrabajadoresByAcumuladoABM_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Ejercicio", Ejercicio), New SqlParameter("@Acumulado", Acumulado), New SqlParameter("@SelAcumulado", SelAcumulado), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@Agrupado", Agrupado), New SqlParameter("@TiposTrabajador", TiposTrabajador), New SqlParameter("@Conceptos", Conceptos), New SqlParameter("@Activo", Activo), New SqlParameter("@Operacion", Operacion))
    End Function

    Public Shared Function GetTrabajadoresByAcumuladoFiscal(ByVal CveEmpresa As Object, ByVal Nominas As Object, ByVal Ejercicio As Object, ByVal Acumulado As Object, ByVal SelAcumulado As Object, ByVal Sucursales As Object, ByVal Agrupado As Object, ByVal TiposTrabajador As Object, ByVal Activo As Object, ByVal Operacion As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresByAcumuladoFiscal", "sp_GetTrabajadoresByAcumuladoFiscal_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Ejercicio", Ejercicio), New SqlParameter("@Acumulado", Acumulado), New SqlParameter("@SelAcumulado", SelAcumulado), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@Agrupado", Agrupado), New SqlParameter("@TiposTrabajador", TiposTrabajador), New SqlParameter("@Activo", Activo), New SqlParameter("@Operacion", Operacion))
    End Function

    ''' <summary>
    ''' Condicion and Agrupador are passed through unchanged; this class does not interpret them.
    ''' </summary>
    Public Shared Function GetTrabajadoresAcumGralByTrabajador(ByVal CveEmpresa As Object, ByVal Ejercicio As Object, ByVal Filtro As Object, ByVal Condicion As Object, ByVal Agrupador As Object, ByVal Nominas As Object, ByVal Operacion As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresAcumGralByTrabajador", "sp_GetTrabajadoresAcumGralByTrabajador_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Ejercicio", Ejercicio), New SqlParameter("@Filtro", Filtro), New SqlParameter("@Condicion", Condicion), New SqlParameter("@Agrupador", Agrupador), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Operacion", Operacion))
    End Function

    ''' <summary>
    ''' Sends only the company, sucursal, tipo de trabajador and grouping filters. There is no
    ''' ejercicio argument.
    ''' </summary>
    Public Shared Function GetTrabajadoresProyeccion(ByVal CveEmpresa As Object, ByVal Sucursales As Object, ByVal TiposTrabajador As Object, ByVal Agrupado As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresProyeccion", "sp_GetTrabajadoresProyeccion_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@TiposTrabajador", TiposTrabajador), New SqlParameter("@Agrupado", Agrupado))
    End Function

    Public Shared Function GetConciliacionDetalle(ByVal Ver As Object) As DataTable
        Return EjecutaProcedimiento_("GetConciliacionDetalle", "sp_GetConciliacionDetalle_", New SqlParameter("@Ver", Ver))
    End Function

    ''' <summary>
    ''' SalidaEn is sent as a parameter like the other filters. This method does nothing else with
    ''' it.
    ''' </summary>
    Public Shared Function GetReportePPP(ByVal CveEmpresa As Object, ByVal Nominas As Object, ByVal Sucursales As Object, ByVal TiposTrabajador As Object, ByVal Agrupado As Object, ByVal Ejercicio As Object, ByVal Mes As Object, ByVal SalidaEn As Object) As DataTable
        Return EjecutaProcedimiento_("GetReportePPP", "sp_GetReportePPP_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@TiposTrabajador", TiposTrabajador), New SqlParameter("@Agrupado", Agrupado), New SqlParameter("@Ejercicio", Ejercicio), New SqlParameter("@Mes", Mes), New SqlParameter("@SalidaEn", SalidaEn))
    End Function

    ''' <summary>
    ''' A Sub, so the procedure's table is dropped. The caller gets no success flag, and a failure
    ''' shows only the message box.
    ''' </summary>
    Public Shared Sub CreaTrabajadoresRecibosFiscales(ByVal CveEmpresa As Object, ByVal Opcion As Object, ByVal Usuario As Object, ByVal CveTrabajador As Object)
        EjecutaProcedimiento_("CreaTrabajadoresRecibosFiscales", "sp_CreaTrabajadoresRecibosFiscales_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Opcion", Opcion), New SqlParameter("@Usuario", Usuario), New SqlParameter("@CveTrabajador", CveTrabajador))
    End Sub

    ''' <summary>
    ''' RegContrata is sent as the ninth parameter, after the Filtro value.
    ''' </summary>
    Public Shared Function GetTrabajadoresRecibosFiscales(ByVal CveEmpresa As Object, ByVal TipoRecibo As Object, ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal Filtro As Object, ByVal RegContrata As Object) As DataTable
        Return EjecutaProcedimiento_("GetTrabajadoresRecibosFiscales", "sp_GetTrabajadoresRecibosFiscales_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoRecibo", TipoRecibo), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@Filtro", Filtro), New SqlParameter("@RegContrata", RegContrata))
    End Function

    ''' <summary>
    ''' Has the same eight arguments as GetDetallesRecibosFiscales12. The two methods differ only in
    ''' the procedure they call.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales11(ByVal CveEmpresa As Object, ByVal TipoRecibo As Object, ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal Usuario As Object) As DataTable
        Return EjecutaProcedimiento_("GetDetallesRecibosFiscales11", "sp_GetDetallesRecibosFiscales11_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoRecibo", TipoRecibo), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@Usuario", Usuario))
    End Function

    Public Shared Function GetDetallesRecibosFiscales12(ByVal CveEmpresa As Object, ByVal TipoRecibo As Object, ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal Usuario As Object) As DataTable
        Return EjecutaProcedimiento_("GetDetallesRecibosFiscales12", "sp_GetDetallesRecibosFiscales12_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoRecibo", TipoRecibo), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@Usuario", Usuario))
    End Function

    Public Shared Function GetDetallesRecibosFiscales12A(ByVal CveEmpresa As Object, ByVal TipoRecibo As Object, ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal Usuario As Object, ByVal Segmento As Object) As DataTable
        Return EjecutaProcedimiento_("GetDetallesRecibosFiscales12A", "sp_GetDetallesRecibosFiscales12A_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoRecibo", TipoRecibo), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@Usuario", Usuario), New SqlParameter("@Segmento", Segmento))
    End Function

    ''' <summary>
    ''' Has exactly the same twelve arguments as GetDetallesRecibosFiscales40. Only the procedure
    ''' name tells the two apart.
    ''' </summary>
    Public Shared Function GetDetallesRecibosFiscales12C(ByVal CveEmpresa As Object, ByVal TipoRecibo As Object, ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal Usuario As Object, ByVal Segmento As Object, ByVal ValNeg As Object, ByVal EmpAus As Object, ByVal RegCont As Object) As DataTable
        Return EjecutaProcedimiento_("GetDetallesRecibosFiscales12C", "sp_GetDetallesRecibosFiscales12C_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoRecibo", TipoRecibo), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@Usuario", Usuario), New SqlParameter("@Segmento", Segmento), New SqlParameter("@ValNeg", ValNeg), New SqlParameter("@EmpAus", EmpAus), New SqlParameter("@RegCont", RegCont))
    End Function

    Public Shared Function GetDetallesRecibosFiscales40(ByVal CveEmpresa As Object, ByVal TipoRecibo As Object, ByVal TipoNomina As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object, ByVal Usuario As Object, ByVal Segmento As Object, ByVal ValNeg As Object, ByVal EmpAus As Object, ByVal RegCont As Object) As DataTable
        Return EjecutaProcedimiento_("GetDetallesRecibosFiscales40", "sp_GetDetallesRecibosFiscales40_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@TipoRecibo", TipoRecibo), New SqlParameter("@TipoNomina", TipoNomina), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF), New SqlParameter("@Usuario", Usuario), New SqlParameter("@Segmento", Segmento), New SqlParameter("@ValNeg", ValNeg), New SqlParameter("@EmpAus", EmpAus), New SqlParameter("@RegCont", RegCont))
    End Function

    Public Shared Function GetErroresRecibosFiscales(ByVal Usuario As Object) As DataTable
        Return EjecutaProcedimiento_("GetErroresRecibosFiscales", "sp_GetErroresRecibosFiscales_", New SqlParameter("@Usuario", Usuario))
    End Function

    ''' <summary>
    ''' Passes no parameters. The empty ParamArray skips the DBNull loop, and AddRange adds nothing.
    ''' </summary>
    Public Shared Function GetResumenFiscales12A() As DataTable
        Return EjecutaProcedimiento_("GetResumenFiscales12A", "sp_GetResumenFiscales12A_")
    End Function

    ''' <summary>
    ''' The three Fideicomiso functions take the same nine arguments in the same order and call
    ''' different procedures.
    ''' </summary>
    Public Shared Function GetCalculoFideicomisoFlujoNomina(ByVal CveEmpresa As Object, ByVal Sucursales As Object, ByVal Fideicomisos As Object, ByVal CentrosCosto As Object, ByVal Nominas As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object) As DataTable
        Return EjecutaProcedimiento_("GetCalculoFideicomisoFlujoNomina", "sp_GetCalculoFideicomisoFlujoNomina_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@Fideicomisos", Fideicomisos), New SqlParameter("@CentrosCosto", CentrosCosto), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF))
    End Function

    Public Shared Function GetCalculoFideicomisoFlujoRelativos(ByVal CveEmpresa As Object, ByVal Sucursales As Object, ByVal Fideicomisos As Object, ByVal CentrosCosto As Object, ByVal Nominas As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object) As DataTable
        Return EjecutaProcedimiento_("GetCalculoFideicomisoFlujoRelativos", "sp_GetCalculoFideicomisoFlujoRelativos_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@Fideicomisos", Fideicomisos), New SqlParameter("@CentrosCosto", CentrosCosto), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF))
    End Function

    Public Shared Function GetCalculoFideicomisoFusionados(ByVal CveEmpresa As Object, ByVal Sucursales As Object, ByVal Fideicomisos As Object, ByVal CentrosCosto As Object, ByVal Nominas As Object, ByVal Periodo As Object, ByVal Estado As Object, ByVal FecI As Object, ByVal FecF As Object) As DataTable
        Return EjecutaProcedimiento_("GetCalculoFideicomisoFusionados", "sp_GetCalculoFideicomisoFusionados_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@Fideicomisos", Fideicomisos), New SqlParameter("@CentrosCosto", CentrosCosto), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Periodo", Periodo), New SqlParameter("@Estado", Estado), New SqlParameter("@FecI", FecI), New SqlParameter("@FecF", FecF))
    End Function

    ''' <summary>
    ''' Passes no parameters and returns whatever the procedure selects.
    ''' </summary>
    Public Shared Function GetTmpRelacionUUID() As DataTable
        Return EjecutaProcedimiento_("GetTmpRelacionUUID", "sp_GetTmpRelacionUUID_")
    End Function

    ''' <summary>
    ''' Takes Tipo and Operacion as arguments rather than from the instance properties of the same
    ''' names, so it can be called without an instance.
    ''' </summary>
    Public Shared Sub AfectaTmpRelacionUUID(ByVal Tipo As Object, ByVal Operacion As Object)
        EjecutaProcedimiento_("AfectaTmpRelacionUUID", "sp_AfectaTmpRelacionUUID_", New SqlParameter("@Tipo", Tipo), New SqlParameter("@Operacion", Operacion))
    End Sub

    ''' <summary>
    ''' Sends twelve arguments and returns nothing to the caller. The GetCostos functions that
    ''' follow pass no parameters at all.
    ''' </summary>
    Public Shared Sub Calculo_Costos(ByVal CveEmpresa As Object, ByVal Nominas As Object, ByVal Activo As Object, ByVal Sucursales As Object, ByVal TiposTrabajador As Object, ByVal Agrupado As Object, ByVal Ejercicio As Object, ByVal DiasCosto As Object, ByVal Staffing As Object, ByVal IncSalMin As Object, ByVal IncSueldo As Object, ByVal AplicaStaffing As Object)
        EjecutaProcedimiento_("Calculo_Costos", "sp_Calculo_Costos_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@Nominas", Nominas), New SqlParameter("@Activo", Activo), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@TiposTrabajador", TiposTrabajador), New SqlParameter("@Agrupado", Agrupado), New SqlParameter("@Ejercicio", Ejercicio), New SqlParameter("@DiasCosto", DiasCosto), New SqlParameter("@Staffing", Staffing), New SqlParameter("@IncSalMin", IncSalMin), New SqlParameter("@IncSueldo", IncSueldo), New SqlParameter("@AplicaStaffing", AplicaStaffing))
    End Sub

    ''' <summary>
    ''' Parameterless, like GetCostosResumen, GetCostosTotales and GetCostosTotalesRes. Each differs
    ''' only in the procedure it runs.
    ''' </summary>
    Public Shared Function GetCostosDetalle() As DataTable
        Return EjecutaProcedimiento_("GetCostosDetalle", "sp_GetCostosDetalle_")
    End Function

    Public Shared Function GetCostosResumen() As DataTable
        Return EjecutaProcedimiento_("GetCostosResumen", "sp_GetCostosResumen_")
    End Function

    Public Shared Function GetCostosTotales() As DataTable
        Return EjecutaProcedimiento_("GetCostosTotales", "sp_GetCostosTotales_")
    End Function

    Public Shared Function GetCostosTotalesRes() As DataTable
        Return EjecutaProcedimiento_("GetCostosTotalesRes", "sp_GetCostosTotalesRes_")
    End Function

    ''' <summary>
    ''' Three year arguments are sent separately: EjercicioActual, EjercicioProyecta and
    ''' EjercicioAcumulado. Each goes to the parameter of the same name, so their order among the
    ''' arguments matters.
    ''' </summary>
    Public Shared Sub Calculo_Proyeccion(ByVal CveEmpresa As Object, ByVal EjercicioActual As Object, ByVal EjercicioProyecta As Object, ByVal Sucursales As Object, ByVal TiposTrabajador As Object, ByVal Agrupado As Object, ByVal EjercicioAcumulado As Object, ByVal Acumulado As Object)
        EjecutaProcedimiento_("Calculo_Proyeccion", "sp_Calculo_Proyeccion_", New SqlParameter("@CveEmpresa", CveEmpresa), New SqlParameter("@EjercicioActual", EjercicioActual), New SqlParameter("@EjercicioProyecta", EjercicioProyecta), New SqlParameter("@Sucursales", Sucursales), New SqlParameter("@TiposTrabajador", TiposTrabajador), New SqlParameter("@Agrupado", Agrupado), New SqlParameter("@EjercicioAcumulado", EjercicioAcumulado), New SqlParameter("@Acumulado", Acumulado))
    End Sub

    ''' <summary>
    ''' Parameterless readers: GetCalculoProyeccionDet, ResGral and Staff.
    ''' </summary>
    Public Shared Function GetCalculoProyeccionDet() As DataTable
        Return EjecutaProcedimiento_("GetCalculoProyeccionDet", "sp_GetCalculoProyeccionDet_")
    End Function

    Public Shared Function GetCalculoProyeccionResGral() As DataTable
        Return EjecutaProcedimiento_("GetCalculoProyeccionResGral", "sp_GetCalculoProyeccionResGral_")
    End Function

    Public Shared Function GetCalculoProyeccionStaff() As DataTable
        Return EjecutaProcedimiento_("GetCalculoProyeccionStaff", "sp_GetCalculoProyeccionStaff_")
    End Function

    ''' <summary>
    ''' Ejecuta el procedimiento en la base del sistema y regresa sus renglones, o Nothing si falla.
    ''' </summary>
    Private Shared Function EjecutaProcedimiento_(ByVal Metodo As String, ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        ' A new table is created on every call, so rows never carry over from one call to the
        ' next.
        Dim Tabla As New DataTable
        Try
            ' SqlClient treats a parameter whose Value is Nothing as not supplied. The procedure
            ' would then use its default, or fail if the parameter is required. Setting
            ' DBNull.Value sends an explicit NULL instead.
            For Each Parametro As SqlParameter In Parametros
                If Parametro.Value Is Nothing Then Parametro.Value = DBNull.Value
            Next
            ' Fill opens the connection when it is closed and closes it afterwards. The Using
            ' blocks then dispose the connection and the command, even when an error occurs.
            Using cn As New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST), cms As New SqlCommand(Procedimiento, cn)
                cms.CommandType = CommandType.StoredProcedure
                ' CommandTimeout is in seconds, so 30000 lets a procedure run for about 8 hours 20
                ' minutes before SqlClient cancels it.
                cms.CommandTimeout = 30000
                ' A SqlParameter can belong to only one parameter collection at a time. That is
                ' why each wrapper builds new SqlParameter objects on every call instead of
                ' reusing shared ones.
                cms.Parameters.AddRange(Parametros)
                Using dta As New SqlDataAdapter(cms)
                    dta.Fill(Tabla)
                End Using
            End Using
            Return Tabla
        Catch ex As Exception
            ' The message names the wrapper passed in Metodo. For example, a timeout in
            ' GetCostosDetalle shows "CLS_CATALOGOS.GetCostosDetalle : " followed by the SqlClient
            ' message.
            MessageBox.Show("CLS_CATALOGOS." & Metodo & " : " & ex.Message)
            ' Returns Nothing rather than an empty table, so callers can tell a failure from a
            ' query that returned no rows.
            Return Nothing
        End Try
    End Function

End Class
End Namespace
