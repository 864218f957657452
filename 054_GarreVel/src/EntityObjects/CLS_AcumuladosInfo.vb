' Carries one accumulation record per worker, concept and year: twelve monthly totals, six
' two-month totals and a yearly total, all Double. FieldNames pairs each property with a
' same-named constant holding its coded column name, so mapping code can pair them by name.
Namespace EntityObjects
Public Class CLS_AcumuladosInfo
    Public Property Id As Integer
    Public Property ClaveTrabajador As String
    Public Property ClaveConcepto As String
    ''' <summary>
    ''' Ano is a String here, while the annual and monthly header classes type their year as Double,
    ''' so a year moved between them needs converting.
    ''' </summary>
    Public Property Ano As String
    Public Property AcumEnero As Double
    Public Property AcumFebreo As Double
    Public Property AcumMarzo As Double
    Public Property AcumAbril As Double
    Public Property AcumMayo As Double
    Public Property AcumJunio As Double
    Public Property AcumJulio As Double
    Public Property AcumAgosto As Double
    Public Property AcumSeptiembre As Double
    Public Property AcumOctubre As Double
    Public Property AcumNoviembre As Double
    Public Property AcumDiciembre As Double
    ''' <summary>
    ''' The Bimestre values and Anual are stored, not computed from the months, so nothing here
    ''' keeps them equal to the monthly sums.
    ''' </summary>
    Public Property Bimestre1 As Double
    Public Property Bimestre2 As Double
    Public Property Bimestre3 As Double
    Public Property Bimestre4 As Double
    Public Property Bimestre5 As Double
    Public Property Bimestre6 As Double
    Public Property Anual As Double
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Coded names follow the property type: cve and txt names go to String properties, and num
        ''' names go to Double ones.
        ''' </summary>
        Public Const ClaveTrabajador As String = "cve189"
        Public Const ClaveConcepto As String = "txt354"
        Public Const Ano As String = "txt355"
        Public Const AcumEnero As String = "num162"
        Public Const AcumFebreo As String = "num163"
        Public Const AcumMarzo As String = "num164"
        Public Const AcumAbril As String = "num165"
        Public Const AcumMayo As String = "num166"
        Public Const AcumJunio As String = "num167"
        Public Const AcumJulio As String = "num168"
        Public Const AcumAgosto As String = "num169"
        Public Const AcumSeptiembre As String = "num170"
        Public Const AcumOctubre As String = "num171"
        Public Const AcumNoviembre As String = "num172"
        Public Const AcumDiciembre As String = "num173"
        Public Const Bimestre1 As String = "num174"
        Public Const Bimestre2 As String = "num175"
        Public Const Bimestre3 As String = "num176"
        Public Const Bimestre4 As String = "num177"
        Public Const Bimestre5 As String = "num178"
        Public Const Bimestre6 As String = "num179"
        Public Const Anual As String = "num180"
    End Class
End Class
End Namespace
