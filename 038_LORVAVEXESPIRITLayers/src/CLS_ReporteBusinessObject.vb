''' <summary>
''' Builds report objects for the monthly and bimonthly accumulated totals of a year and for the
''' current payroll. Each public method creates a new data object, stores its filter in a new
''' CLS_ReporteInfo, passes that object to the data layer and keeps the returned data in Datos.
''' Errors are rethrown as a new Exception whose message is prefixed with the method name.
''' </summary>
Public Class CLS_ReporteBusinessObject
    
    Private m_ReporteDAO As CLS_ReporteDataObject


#Region "Acumulado Timbrado"

    Public Function GetAcumuladosMensual(Anio As Integer) As CLS_ReporteInfo
        Try
            m_ReporteDAO = New CLS_ReporteDataObject

            Dim ReporteResult As New CLS_ReporteInfo
            ' The year reaches the data layer only as text in Filtro, so 2024 becomes "2024".
            ReporteResult.Filtro = Anio.ToString
            ReporteResult.Datos = m_ReporteDAO.GetAcumuladosMensuales(ReporteResult)
            Return ReporteResult
        Catch ex As Exception
            Throw New Exception(String.Format("GetAcumuladosMensual: {0}", ex.Message))
        End Try

    End Function


    Public Function GetAcumuladosBimestral(Anio As Integer) As CLS_ReporteInfo
        Try
            m_ReporteDAO = New CLS_ReporteDataObject

            Dim ReporteResult As New CLS_ReporteInfo
            ReporteResult.Filtro = Anio.ToString
            ReporteResult.Datos = m_ReporteDAO.GetAcumuladosBimestrales(ReporteResult)
            Return ReporteResult
        Catch ex As Exception
            Throw New Exception(String.Format("GetAcumuladosBimestral: {0}", ex.Message))
        End Try

    End Function

    Public Function ReporteNominaActual() As CLS_ReporteInfo
        Try
            m_ReporteDAO = New CLS_ReporteDataObject

            Dim ReporteResult As New CLS_ReporteInfo
            ' This report takes no caller input and always sends the fixed filter "2907".
            ReporteResult.Filtro = "2907"
            ReporteResult.Datos = m_ReporteDAO.GetNominaActual(ReporteResult)
            Return ReporteResult
        Catch ex As Exception
            Throw New Exception(String.Format("ReporteNominaActual: {0}", ex.Message))
        End Try
    End Function

#End Region

End Class
