' Holds one row of the list in CLS_AcomulaContratosInfo.Detalle: a worker key, name parts,
' contract dates, Duracion, Estado and DiasAcomulados. A nested FieldNames class gives a string
' field name for every property.
Namespace EntityObjects
Public Class CLS_AcomulaContratosDETInfo

    Public Property Id As Integer
    Public Property Clave As String
    Public Property Paterno As String
    Public Property Materno As String
    Public Property Nombre As String
    ''' <summary>
    ''' UltimoContrato (fha394) and FechaUltimoContrato (fha397) are separate fields, and nothing
    ''' here keeps them equal or derives FechaFin from Duracion.
    ''' </summary>
    Public Property UltimoContrato As Date
    Public Property Duracion As Double
    Public Property FechaFin As Date
    Public Property Estado As String
    Public Property DiasAcomulados As Double
    Public Property FechaUltimoContrato As Date


    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve214"
        Public Const Paterno As String = "txt391"
        Public Const Materno As String = "txt392"
        Public Const Nombre As String = "txt393"
        Public Const UltimoContrato As String = "fha394"
        Public Const Duracion As String = "num214"
        Public Const FechaFin As String = "fha395"
        Public Const Estado As String = "txt396"
        Public Const DiasAcomulados As String = "num215"
        Public Const FechaUltimoContrato As String = "fha397"
    End Class

End Class

End Namespace
