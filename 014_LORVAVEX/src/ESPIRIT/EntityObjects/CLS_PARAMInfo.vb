' Holds a set of parameters as plain properties, each either a String code or a Double amount. A
' nested FieldNames class pairs every property with a field-name string under the same identifier.
Namespace ESPIRIT.EntityObjects

Public Class CLS_PARAMInfo

    ''' <summary>
    ''' Id pairs with Num_Doc, the same key name used by every entity class in this document.
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' The String properties from here through PagoReingresoPer pair with cve-prefixed field names.
    ''' No format or allowed set of values is enforced on them.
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
    ''' From AjusteNeto onward every property is a Double paired with a num-prefixed field name. An
    ''' unset one reads as 0, which cannot be told apart from a stored zero.
    ''' </summary>
    Public Property AjusteNeto As Double
    Public Property PagoVales As Double
    ''' <summary>
    ''' ValesConfianzaM/ValesConfianzaPorc, ValesSindicatoM/ValesSindicatoPorc and
    ''' CuotaSindicalM/CuotaSindicalPorc come in pairs, but nothing in this class ties one member of
    ''' a pair to the other or limits which can be set.
    ''' </summary>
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
    ''' The RecorrerFaltas properties are declared in the order 4, 1, 2, 3, and their field names
    ''' follow declaration order (num298 to num301). So RecorrerFaltas4 maps to num298, not num301,
    ''' and RecorrerFaltas3 maps to num301.
    ''' </summary>
    Public Property RecorrerFaltas4 As Double
    Public Property RecorrerFaltas1 As Double
    Public Property RecorrerFaltas2 As Double
    Public Property RecorrerFaltas3 As Double
    Public Property PremioAsistencia As Double
    ''' <summary>
    ''' Each constant shares its name with a property above, so FieldNames.X gives the field name of
    ''' property X. Keep both in step when adding or renaming either.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Several cve and num names share digits, for example cve291 for FaltasPremioAsis and
        ''' num291 for PorcFAConfianza. Only the prefix keeps them distinct, so it must not be
        ''' dropped.
        ''' </summary>
        Public Const TipoFaltas As String = "cve272"
        Public Const ValesEfectivo As String = "cve275"
        Public Const ValesFiniquito As String = "cve276"
        Public Const DescuentoComedor As String = "cve281"
        Public Const DosPorcSobreNomina As String = "cve282"
        Public Const FaltasPremioAsis As String = "cve291"
        Public Const AjusteMensual As String = "cve292"
        Public Const AjusteAnual As String = "cve293"
        Public Const AjusteIspiAguinaldo As String = "cve294"
        Public Const TipofaltasAguin As String = "cve296"
        Public Const IncapacidadesAguin As String = "cve297"
        Public Const DesglosarIMSS As String = "cve302"
        Public Const Desc7DiaConfianza As String = "cve303"
        Public Const Desc7DiaSindicato As String = "cve304"
        Public Const PagoConfianza As String = "cve305"
        Public Const PagoVacaciones As String = "cve306"
        Public Const PagoBajasPeriodo As String = "cve307"
        Public Const PagoReingresoPer As String = "cve308"
        Public Const AjusteNeto As String = "num284"
        Public Const PagoVales As String = "num285"
        Public Const ValesConfianzaM As String = "num286"
        Public Const ValesConfianzaPorc As String = "num287"
        Public Const ValesSindicatoM As String = "num288"
        Public Const ValesSindicatoPorc As String = "num289"
        Public Const PagofondoAhorro As String = "num290"
        Public Const PorcFAConfianza As String = "num291"
        Public Const PorcFASindicato As String = "num292"
        Public Const CuotaSindicalM As String = "num293"
        Public Const CuotaSindicalPorc As String = "num294"
        Public Const PrimaDominical As String = "num295"
        Public Const PremioPuntualidad As String = "num296"
        Public Const SubsNoAcreditable As String = "num297"
        Public Const RecorrerFaltas4 As String = "num298"
        Public Const RecorrerFaltas1 As String = "num299"
        Public Const RecorrerFaltas2 As String = "num300"
        Public Const RecorrerFaltas3 As String = "num301"
        Public Const PremioAsistencia As String = "num302"
    End Class

End Class

End Namespace
