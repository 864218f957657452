''' <summary>
''' Returns the DataTable from GetNominaActualTable on a new CLS_NominaDataObject created for each
''' call.
''' </summary>
Public Class CLS_NominaBusinessObject

#Region "Consultar"

    Private m_NominaDAO As CLS_NominaDataObject
    Public Function GetNominaActualAsTable() As DataTable
        m_NominaDAO = New CLS_NominaDataObject()
        Return m_NominaDAO.GetNominaActualTable()

    End Function


#End Region

End Class
