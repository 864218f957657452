Namespace EntityObjects

    ''' <summary>Una ayuda (F4) sobre una tabla: dbTAB_EST.</summary>
    Public Class CLS_TabEstInfo

        Public Enum eStatus
            Inactivo = 0
            Activo = 1
            ' Una ayuda incluida en las listas (F4) es una ayuda activa.
            Included = Activo
        End Enum

        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Description As String = ""
        Public Property TableName As String = ""
        Public Property Field1 As String = ""
        Public Property Field2 As String = ""
        Public Property Header1 As String = ""
        Public Property Header2 As String = ""
        Public Property Status As eStatus = eStatus.Activo

    End Class

End Namespace
