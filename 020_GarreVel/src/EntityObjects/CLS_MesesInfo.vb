' Holds one month record: Mes and NombredeMes as text, DIAS_MES and NUMEROBIM as integers, and the
' paired BIM_MES1 and BIM_MES2 strings. FieldNames keeps a string constant under each property's
' name.
Namespace EntityObjects
Public Class CLS_MesesInfo
    Public Property Id As Integer
    Public Property Mes As String
    Public Property DIAS_MES As Integer
    ''' <summary>
    ''' NUM_MES is a String while NumerodeMes is a Double, so the two must be set separately;
    ''' nothing here converts one into the other.
    ''' </summary>
    Public Property NUM_MES As String
    Public Property NombredeMes As String
    Public Property NumerodeMes As Double
    Public Property NUMEROBIM As Integer
    Public Property BIM_MES1 As String
    Public Property BIM_MES2 As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Mes As String = "txt66"
        Public Const DIAS_MES As String = "DIAS_MES"
        Public Const NUM_MES As String = "NUM_MES"
        Public Const NombredeMes As String = "NombreMes"
        Public Const NumerodeMes As String = "NumeroMes"
        Public Const NUMEROBIM As String = "NUMEROBIM"
        Public Const BIM_MES1 As String = "BIM_MES1"
        Public Const BIM_MES2 As String = "BIM_MES2"
    End Class
End Class
End Namespace
