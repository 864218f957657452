Namespace EntityObjects.InternalBooks

    ''' <summary>
    ''' Un procedimiento almacenado que guarda el framework (dbPROCEDURES): su nombre (el objeto en la
    ''' base es usp_Name), código, descripción y el texto de su cuerpo.
    ''' </summary>
    Public Class CLS_ProceduresDbInfo

        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property StoredProcedure As String = ""

    End Class

End Namespace
