Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace Data

    ''' <summary>
    ''' HandPunch's data object (HandPunchBusinessObject declares it and
    ''' HandCompanyBusinessObject reads through it): the companies whose badge numbers the HandPunch terminals
    ''' send (dbHANDCOMPANY), each with the database its punches go to and the first digit / length of its keys.
    ''' </summary>
    Public Class HandPunchDataObject
        Inherits CLS_BaseDataLayer

        Public Function GetHandCompanyList() As List(Of HandCompanyEntityObject)
            Dim dt As DataTable = ExecuteDatatable("select ID, CLAVE_EMPRESA, RFC, BASE_DATOS, PREFIJO, LONGITUD from dbHANDCOMPANY order by ID", Nothing, Nothing)
            Dim lista As New List(Of HandCompanyEntityObject)
            For Each dr As DataRow In dt.Rows
                Dim empresa As New HandCompanyEntityObject
                empresa.Id = dr("ID")
                empresa.ClaveEmpresa = dr("CLAVE_EMPRESA").ToString.Trim
                empresa.Rfc = dr("RFC").ToString.Trim
                empresa.Database = dr("BASE_DATOS").ToString.Trim
                empresa.Prefijo = IIf(IsDBNull(dr("PREFIJO")), 0, dr("PREFIJO"))
                empresa.Longitud = IIf(IsDBNull(dr("LONGITUD")), 0, dr("LONGITUD"))
                empresa.ConnectionString = ConnectionString()
                lista.Add(empresa)
            Next
            Return lista
        End Function

    End Class

End Namespace
