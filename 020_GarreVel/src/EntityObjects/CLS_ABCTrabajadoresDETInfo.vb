' Holds one record whose properties line up by name with the column constants in FieldNames, so
' code reading or writing a row uses each FieldNames constant as the column for the property of
' the same name.
Namespace EntityObjects
Public Class CLS_ABCTrabajadoresDETInfo
#Region " Field Names "

  Public Class FieldNames
    ''' <summary>
    ''' The member names and column texts differ for most fields here, so the column must come from
    ''' these constants, not from the property names.
    ''' </summary>
    Public Const Id As String = "Num_Doc"
    Public Const Fecha As String = "fha251"
    Public Const Observaciones As String = "txt252"
    Public Const Percepciones As String = "num123"
    Public Const DatosBase As String = "num124"
    Public Const Periodo As String = "cve232"
  End Class

#End Region

  Public Property Id As Integer
  Public Property Fecha As Date
  Public Property Observaciones As String
  Public Property Percepciones As Double
  Public Property DatosBase As Double
  Public Property Periodo As String

End Class
End Namespace
