''' <summary>
''' Returns a CLS_PeriodoInfo by creating a fresh CLS_PeriodoDataObject in the shared field on every
''' call and passing a type code string to GetPeriodoActual. The named methods fix the code: Semanal
''' sends "1", Quincenal "2", Catorcenal "3" and Mensual "4". GetPeriodoActualByTipoNomina passes
''' any code it is given and defaults to "2", the same code as the Quincenal method.
''' </summary>
Public Class CLS_PeriodoBusinessObject

#Region "Consultar"

    Private m_PeriodoDAO As CLS_PeriodoDataObject

    Public Function GetPeriodoActualByTipoNomina(Optional ByVal TipoNomina As String = "2") As CLS_PeriodoInfo

        m_PeriodoDAO = New CLS_PeriodoDataObject()
        Return m_PeriodoDAO.GetPeriodoActual(TipoNomina)

    End Function

    Public Function GetPeriodoActualNominaSemanal() As CLS_PeriodoInfo

        m_PeriodoDAO = New CLS_PeriodoDataObject()
        Return m_PeriodoDAO.GetPeriodoActual("1")

    End Function
    Public Function GetPeriodoActualNominaQuincenal() As CLS_PeriodoInfo

        m_PeriodoDAO = New CLS_PeriodoDataObject()
        Return m_PeriodoDAO.GetPeriodoActual("2")

    End Function
    Public Function GetPeriodoActualNominaCatorcenal() As CLS_PeriodoInfo

        m_PeriodoDAO = New CLS_PeriodoDataObject()
        Return m_PeriodoDAO.GetPeriodoActual("3")

    End Function
        Public Function GetPeriodoActualNominaMensual() As CLS_PeriodoInfo

            m_PeriodoDAO = New CLS_PeriodoDataObject()
            Return m_PeriodoDAO.GetPeriodoActual("4")

        End Function
#End Region

End Class
