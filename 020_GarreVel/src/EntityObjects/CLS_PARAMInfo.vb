' Carries one parameter record as flat properties: String settings followed by Double amounts and
' percentages. The nested FieldNames class pairs each property with a stored field name, so code
' that reads or writes the record can look up names by property instead of repeating literals. No
' logic runs here; values are whatever the caller assigns.
Namespace EntityObjects
    Public Class CLS_PARAMInfo
        ''' <summary>
        ''' Id shares the field name Num_Doc with the other entity classes shown, so Num_Doc
        ''' identifies the record in each of them.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' String properties are Nothing, not an empty string, until assigned; every one of them
        ''' maps to a cve-prefixed field name.
        ''' </summary>
        Public Property TipoFaltas As String
        Public Property ValesEfectivo As String
        Public Property ValesFiniquito As String
        Public Property DescuentoComedor As String
        Public Property DosPorcSobreNomina As String
        Public Property FaltasPremioAsis As String
        Public Property AjusteMensual As String
        Public Property AjusteAnual As String
        Public Property AjusteIspiAguinaldo As String
        Public Property TipofaltasAguin As String
        Public Property IncapacidadesAguin As String
        Public Property DesglosarIMSS As String
        Public Property Desc7DiaConfianza As String
        Public Property Desc7DiaSindicato As String
        Public Property PagoConfianza As String
        Public Property PagoVacaciones As String
        Public Property PagoBajasPeriodo As String
        Public Property PagoReingresoPer As String
        ''' <summary>
        ''' Double properties are 0 when unset, so an unassigned amount cannot be told apart from a
        ''' real zero; every one maps to a num-prefixed field name.
        ''' </summary>
        Public Property AjusteNeto As Double
        Public Property PagoVales As Double
        Public Property ValesConfianzaM As Double
        Public Property ValesConfianzaPorc As Double
        Public Property ValesSindicatoM As Double
        Public Property ValesSindicatoPorc As Double
        Public Property PagofondoAhorro As Double
        Public Property PorcFAConfianza As Double
        Public Property PorcFASindicato As Double
        Public Property CuotaSindicalM As Double
        Public Property CuotaSindicalPorc As Double
        Public Property PrimaDominical As Double
        Public Property PremioPuntualidad As Double
        Public Property SubsNoAcreditable As Double
        ''' <summary>
        ''' RecorrerFaltas4 is declared before 1, 2 and 3 yet maps to num298, one below
        ''' RecorrerFaltas1's num299, so match fields by property name, never by declaration order.
        ''' </summary>
        Public Property RecorrerFaltas4 As Double
        Public Property RecorrerFaltas1 As Double
        Public Property RecorrerFaltas2 As Double
        Public Property RecorrerFaltas3 As Double
        Public Property PremioAsistencia As Double

        ''' <summary>
        ''' Field numbers are not contiguous, for example cve272 jumps to cve275 and cve282 to
        ''' cve291, so names cannot be computed from an index and each new constant must be added
        ''' explicitly.
        ''' </summary>
        Public Class FieldNames
            Public Const Id = "Num_Doc"
            Public Const TipoFaltas = "cve272"
            Public Const ValesEfectivo = "cve275"
            Public Const ValesFiniquito = "cve276"
            Public Const DescuentoComedor = "cve281"
            Public Const DosPorcSobreNomina = "cve282"
            Public Const FaltasPremioAsis = "cve291"
            Public Const AjusteMensual = "cve292"
            Public Const AjusteAnual = "cve293"
            Public Const AjusteIspiAguinaldo = "cve294"
            Public Const TipofaltasAguin = "cve296"
            Public Const IncapacidadesAguin = "cve297"
            Public Const DesglosarIMSS = "cve302"
            Public Const Desc7DiaConfianza = "cve303"
            Public Const Desc7DiaSindicato = "cve304"
            Public Const PagoConfianza = "cve305"
            Public Const PagoVacaciones = "cve306"
            Public Const PagoBajasPeriodo = "cve307"
            Public Const PagoReingresoPer = "cve308"
            Public Const AjusteNeto = "num284"
            Public Const PagoVales = "num285"
            Public Const ValesConfianzaM = "num286"
            Public Const ValesConfianzaPorc = "num287"
            Public Const ValesSindicatoM = "num288"
            Public Const ValesSindicatoPorc = "num289"
            Public Const PagofondoAhorro = "num290"
            Public Const PorcFAConfianza = "num291"
            Public Const PorcFASindicato = "num292"
            Public Const CuotaSindicalM = "num293"
            Public Const CuotaSindicalPorc = "num294"
            Public Const PrimaDominical = "num295"
            Public Const PremioPuntualidad = "num296"
            Public Const SubsNoAcreditable = "num297"
            Public Const RecorrerFaltas4 = "num298"
            Public Const RecorrerFaltas1 = "num299"
            Public Const RecorrerFaltas2 = "num300"
            Public Const RecorrerFaltas3 = "num301"
            Public Const PremioAsistencia = "num302"
        End Class
    End Class

End Namespace
