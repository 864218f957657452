' Names the four columns of a payroll category catalog, NUM_DOC, CLAVE, DESCRIPCION and DIAS, in
' FieldNames.Header. The class has no data members.
Namespace EntityObjects
Public Class CLS_dbCATEGORIASNOMINA_INFO
    Public Class FieldNames

        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const CLAVE As String = "CLAVE"
            Public Const DESCRIPCION As String = "DESCRIPCION"
            Public Const DIAS As String = "DIAS"
        End Class
    End Class
End Class
End Namespace
