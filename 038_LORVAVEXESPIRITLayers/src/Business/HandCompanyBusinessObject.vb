Imports LORVAVEX.ESPIRIT.Layers.Entities
Imports LORVAVEX.ESPIRIT.Layers.Data

Namespace Business

    ''' <summary>
    ''' The HandPunch companies (HandPunchBusinessObject reads the list to pick
    ''' each punch's company and database).
    ''' </summary>
    Public Class HandCompanyBusinessObject

        Public Function GetHandCompanyList() As List(Of HandCompanyEntityObject)
            Return New HandPunchDataObject().GetHandCompanyList()
        End Function

    End Class

End Namespace
