' Report queries that each bind ReporteInfo.Filtro to one SQL parameter and return the rows as a
' DataTable through the inherited ExecuteDatatable. The three accumulated-totals methods differ
' only in table name and filter by year, while the payroll query filters by period key. No state
' is kept between calls.
Imports LORVAVEX.ESPIRIT.Layers.Entity

Partial Public Class CLS_ReporteDataObject
    Inherits CLS_BaseDataLayer

    Public Function Demo() As DataTable
        Dim sSQL As String
        sSQL = ""
        Return ExecuteDatatable(sSQL, Nothing, Nothing)
    End Function

    Public Function GetAcumuladosMensuales(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable
        Dim sSQL As String
        ' Names and values are built in matching order, so @anio pairs with Filtro; keep both
        ' arrays aligned if parameters are added.
        Dim ParameterNames() As String = {"@anio"}
        Dim ParameterValues() As Object = {ReporteInfo.Filtro}
        ' Filtro is bound as a parameter rather than concatenated into the SQL text, and every
        ' column is returned.
        sSQL = "select * from dbTRABACUM_M where (anio=@anio)"
        Return ExecuteDatatable(sSQL, ParameterNames, ParameterValues)
    End Function

    ''' <summary>
    ''' This follows the same pattern as the monthly query, against the bimonthly table.
    ''' </summary>
    Public Function GetAcumuladosBimestrales(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable
        Dim sSQL As String
        Dim ParameterNames() As String = {"@anio"}
        Dim ParameterValues() As Object = {ReporteInfo.Filtro}
        sSQL = "select * from dbTRABACUM_B where (anio=@anio)"
        Return ExecuteDatatable(sSQL, ParameterNames, ParameterValues)
    End Function

    ''' <summary>
    ''' The annual table is queried with the same year filter as the monthly and bimonthly ones.
    ''' </summary>
    Public Function GetAcumuladosAnuales(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable
        Dim sSQL As String
        Dim ParameterNames() As String = {"@anio"}
        Dim ParameterValues() As Object = {ReporteInfo.Filtro}
        sSQL = "select * from dbTRABACUM_A where (anio=@anio)"
        Return ExecuteDatatable(sSQL, ParameterNames, ParameterValues)
    End Function

    ''' <summary>
    ''' Here Filtro is matched against CLAVE_PERIODO rather than a year. The inner join drops
    ''' payroll rows whose CLAVE_TRABAJADOR has no matching dbENC77 row.
    ''' </summary>
    Public Function GetNominaActual(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable
        Dim sSQL As String
        Dim ParameterNames() As String = {"@CLAVE_PERIODO"}
        Dim ParameterValues() As Object = {ReporteInfo.Filtro}
        ' Worker fields come from dbENC77 renamed by alias; CLAVE_TRABAJADOR is taken from
        ' kdx.cve107, which the join makes equal to the payroll key.
        sSQL = "select nom.ID as ID,kdx.cve107 as CLAVE_TRABAJADOR,kdx.txt91 as paterno,kdx.txt92 as materno,kdx.txt93 as nombre,nom.CLAVE_CONCEPTO,nom.CLAVE_PERIODO,nom.cap1,nom.cap2,nom.cap3,nom.total,nom.exento,nom.saldo from dbTRABNOMI_ACT nom inner join dbENC77 kdx on nom.CLAVE_TRABAJADOR=kdx.cve107 where (CLAVE_PERIODO=@CLAVE_PERIODO)"
        Return ExecuteDatatable(sSQL, ParameterNames, ParameterValues)
    End Function

End Class
