' Carries one dated set of IMSS contribution figures, all stored as Double. Most come in pairs, an
' employer value (Pat or Patron) and a worker value (Trab), plus figures whose names end in
' SalTope. The class does no arithmetic, and FieldNames gives the field-name string for each
' property under the same identifier.
Imports GarreVel.BaseObject
Imports System.Xml.Serialization
Namespace EntityObjects
    Public Class CLS_CuotasImssInfo

#Region "Properties"
        Public Property Id() As Integer
        Public Property Fecha() As Date
        Public Property CuotaFPatron() As Double
        Public Property CuotaPropPatron() As Double
        Public Property CuotaPropTrabajado() As Double
        Public Property CReserPenPatron() As Double
        Public Property CReserPenTrab() As Double
        Public Property PresenDPatron() As Double
        Public Property PresenDTrab() As Double
        Public Property InvalidezVidaPat() As Double
        Public Property InvalidezVidaTrab() As Double
        Public Property InvyVidaSalTope() As Double
        Public Property Guarderia() As Double
        Public Property Retiro() As Double
        Public Property CesantiaVejezPat() As Double
        Public Property CesaniaVejezTrab() As Double
        Public Property CesyVejezSalTope() As Double
        Public Property AporPatronalINF() As Double
#End Region
        ''' <summary>
        ''' Fecha maps to an fha name and every Double maps to a num name, matching the prefix
        ''' scheme of the other record classes.
        ''' </summary>
        Public Class FieldNames
            ''' <summary>
            ''' This is lower-case num_doc, where some sibling classes use Num_Doc; a case-sensitive
            ''' comparison treats the two as distinct.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const Fecha As String = "fha20"
            Public Const CuotaFPatron As String = "num26"
            Public Const CuotaPropPatron As String = "num27"
            Public Const CuotaPropTrabajado As String = "num28"
            Public Const CReserPenPatron As String = "num29"
            Public Const CReserPenTrab As String = "num30"
            Public Const PresenDPatron As String = "num31"
            Public Const PresenDTrab As String = "num32"
            Public Const InvalidezVidaPat As String = "num33"
            Public Const InvalidezVidaTrab As String = "num34"
            Public Const InvyVidaSalTope As String = "num35"
            Public Const Guarderia As String = "num36"
            Public Const Retiro As String = "num37"
            Public Const CesantiaVejezPat As String = "num38"
            Public Const CesaniaVejezTrab As String = "num39"
            Public Const CesyVejezSalTope As String = "num40"
            ''' <summary>
            ''' num335 sits outside the consecutive num26 to num40 run used by the other figures.
            ''' </summary>
            Public Const AporPatronalINF As String = "num335"
        End Class
    End Class
End Namespace
