' Holds one settlement capture record as plain properties plus a list of detail rows, and pairs
' each scalar property with its database column name through the nested FieldNames constants. The
' column codes cannot be worked out from the property names, so code that reads or builds rows has
' to look each one up in FieldNames.
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_CapturasFiniquitosInfo

    ' <summary>
    ' Descripción de CLS_CapturasFiniquitos
    ' </summary>

    Public Sub New()
    End Sub

    Public Property Id() As Integer
    Public Property ClavedeTrabajador() As String
    Public Property Nombre() As String
    Public Property ApellidoPaterno() As String
    Public Property ApellidoMaterno() As String
    Public Property RFC() As String
    Public Property Empresa() As String
    Public Property SalarioDirecto() As Double
    Public Property PercepcionMes() As Double
    Public Property ISPTdeMes() As Double
    Public Property ClaveDepartamento() As String
    Public Property Departamento() As String
    Public Property ClavedePuesto() As String
    Public Property Puesto() As String
    ''' <summary>
    ''' The dates are non-nullable DateTime, so an unset value reads as DateTime.MinValue rather
    ''' than Nothing, and code that maps a null column has to pick a value for that case.
    ''' </summary>
    Public Property FechadeIngreso() As DateTime
    Public Property FechadeBaja() As DateTime
    ''' <summary>
    ''' Anos, Meses and Dias are three independent Double values, and nothing here derives them from
    ''' FechadeIngreso and FechadeBaja or keeps them consistent with those dates.
    ''' </summary>
    Public Property Anos() As Double
    Public Property Meses() As Double
    Public Property Dias() As Double
    Public Property ClavedeFiniquito() As String
    Public Property Finiquito() As String
    Public Property ClaveCausa() As String
    Public Property Causa() As String
    Public Property SeConsiderasuNomina() As String
    Public Property NumerodeCheque() As Double
    Public Property FechadeFiniquito() As DateTime
    Public Property Comentarios() As String
    Public Property Activo() As String
    ''' <summary>
    ''' The empty constructor does not create this list, so Detalle is Nothing until it is assigned,
    ''' and adding items before then fails.
    ''' </summary>
    Public Property Detalle() As List(Of CLS_CapturasFiniquitosDETInfo)

        ''' <summary>
        ''' Each constant takes the String type of its literal. Detalle has no entry because it
        ''' holds child objects rather than a column value.
        ''' </summary>
        Public Class FieldNames
            Public Const Id = "Num_Doc"
        Public Const ClavedeTrabajador = "cve333"
        Public Const Nombre = "txt548"
        Public Const ApellidoPaterno = "txt549"
        Public Const ApellidoMaterno = "txt550"
        Public Const RFC = "txt551"
        Public Const Empresa = "txt552"
        Public Const SalarioDirecto = "num324"
        Public Const PercepcionMes = "num325"
        Public Const ISPTdeMes = "num326"
        Public Const ClaveDepartamento = "cve334"
        Public Const Departamento = "txt553"
        Public Const ClavedePuesto = "cve335"
        Public Const Puesto = "txt554"
        Public Const FechadeIngreso = "fha555"
        Public Const FechadeBaja = "fha556"
        Public Const Anos = "num327"
        Public Const Meses = "num328"
        Public Const Dias = "num329"
        Public Const ClavedeFiniquito = "cve336"
        Public Const Finiquito = "txt557"
        Public Const ClaveCausa = "cve337"
        Public Const Causa = "txt558"
        Public Const SeConsiderasuNomina = "txt559"
        Public Const NumerodeCheque = "num330"
        Public Const FechadeFiniquito = "fha560"
        Public Const Comentarios = "txt561"
        Public Const Activo = "cve346"
    End Class

End Class
End Namespace
