Namespace EntityObjects

    ''' <summary>
    ''' Un book: su id (CVE_BLOQ), nombre, tablas de encabezado y detalle y la plantilla que
    ''' describe sus campos.
    ''' </summary>
    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Description As String = ""
        ''' <summary>Vacía = dbENC + id del book.</summary>
        Public Property HeaderTableName As String = ""
        ''' <summary>Vacía = dbDET + id del book.</summary>
        Public Property DetailTableName As String = ""
        Public Property IsForModule As Boolean
        Public Property ModuleName As String = ""
        Public Property TemplateId As Integer
        Public Enum eStatus
 ACTIVO
 Active
 BETA
 NORMAL
 PROCESADO
 End Enum
 Public Property Status As eStatus
    End Class

End Namespace
