''' <summary>
''' Reads the payroll period whose header key matches the given payroll type, joining its detail
''' rows and optional parameter rows, and maps the first returned row into a CLS_PeriodoInfo. The
''' query runs through ExecuteDatatable from the base data layer, and any error surfaces as a new
''' Exception that carries only the message.
''' </summary>
Public Class CLS_PeriodoDataObject
    Inherits LORVAVEX.ESPIRIT.Layers.CLS_BaseDataLayer

    Private Expression As Boolean = False

    Public Function GetPeriodoActual(ByVal TipoNomina As String) As CLS_PeriodoInfo
        Try
            Dim result As CLS_PeriodoInfo
            Dim sql As String
            Dim Dt As DataTable
            Dim Row As DataRow = Nothing

            ' The inner join keeps only headers with a detail row of the same num_doc whose cve64
            ' equals the header's txt61. The left join keeps rows with no parameter record,
            ' leaving the par columns null. With no ORDER BY, the database decides which row comes
            ' first.
            sql = "select " &
                    "per.num_doc as ID, " &
                    "per.cve63 as tipo_nomina, " &
                    "per.txt60 as descripcion, " &
                    "per.txt61 as CLAVE_PERIODO, " &
                    "det.fha64 as fecha_inicial, " &
                    "det.fha65 as fecha_final, " &
                    "det.fha538 as fecha_admonInicial, " &
                    "det.fha539 as fecha_admonFinal, " &
                    "det.txt388 as estatus, " &
                    "par.cve65 as mes_inicial, " &
                    "par.cve66 as mes_final, " &
                    "par.cve69 as bim_inicial, " &
                    "par.cve70 as bim_final, " &
                    "par.cve67 as anio_inicial, " &
                    "par.cve68 as anio_final, " &
                    "par.cve71 as especial1, " &
                    "par.cve72 as especial2, " &
                    "par.cve73 as mes_acumula " &
                    "from dbENC46 per " &
                    "inner join dbDET46 det on (per.num_doc=det.num_doc)and(per.txt61=det.cve64) " &
                    "left join dbENC45 par on (det.num49=par.num_doc) " &
                "where (per.num_doc>0)and(per.cve63=@CLAVE_NOMINA)"


            ' TipoNomina is bound as the @CLAVE_NOMINA parameter, not concatenated into the SQL
            ' text.
            Dt = ExecuteDatatable(sql, New String() {"@CLAVE_NOMINA"}, New Object() {TipoNomina})
            ' A null or empty result yields Nothing, so callers must check for it.
            If (Dt Is Nothing) OrElse (Dt.Rows.Count = 0) Then Return Nothing

            Row = Dt.Rows(0)
            result = New CLS_PeriodoInfo()
            ' CInt, CStr and CDate throw on DBNull, so a null column in the first row fails the
            ' whole call.
            result.Id = CInt(Row("ID"))
            result.TipoNomina = CInt(Row("tipo_nomina"))
            result.Descripcion = CStr(Row("descripcion"))
            result.Clave = CStr(Row("CLAVE_PERIODO"))
            result.FechaInicial = CDate(Row("fecha_inicial"))
            result.FechaFinal = CDate(Row("fecha_final"))
            result.FechaCorteInicial = CDate(Row("fecha_admonInicial"))
            result.FechaCorteFinal = CDate(Row("fecha_admonFinal"))
            result.Estatus = CStr(Row("estatus"))
            Return result
        Catch ex As Exception
            ' The new Exception keeps only the message, dropping the original type, stack trace
            ' and inner exception.
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function
End Class
