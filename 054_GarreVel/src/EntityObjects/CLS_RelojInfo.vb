' Holds JefeDelTrabajador and six settings as Strings, each with a FieldNames key.
Namespace EntityObjects
Public Class CLS_RelojInfo
    Public Property Id As Integer

    Public Property JefeDelTrabajador As String
    ''' <summary>
    ''' These settings are Strings, not Booleans, and nothing here checks their values.
    ''' </summary>
    Public Property PermitirChecar As String
    Public Property RequiereChecar As String
    Public Property PagoHorasExtras As String
    Public Property HorarioFlexible As String
    Public Property PrimaDominical As String
    Public Property FestivosTrabajados As String

    ''' <summary>
    ''' The six settings use consecutive keys cve122 to cve127, while JefeDelTrabajador uses a txt
    ''' key.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const JefeDelTrabajador As String = "txt161"
        Public Const PermitirChecar As String = "cve122"
        Public Const RequiereChecar As String = "cve123"
        Public Const PagoHorasExtras As String = "cve124"
        Public Const HorarioFlexible As String = "cve125"
        Public Const PrimaDominical As String = "cve126"
        Public Const FestivosTrabajados As String = "cve127"
    End Class
End Class
End Namespace
