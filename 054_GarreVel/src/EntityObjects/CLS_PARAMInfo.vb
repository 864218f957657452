' Holds one flat record of settings, with no detail list and no behaviour beyond get/set
' properties that pass values straight through. Every String property maps to a column whose name
' starts with cve, and every Double property maps to one that starts with num, as listed in the
' nested FieldNames class. No setter validates or converts its input. Ranges, units and allowed
' codes are therefore left to whichever code reads or fills the record.
Namespace EntityObjects
Public Class CLS_PARAMInfo
	Private _Id As Integer
	''' <summary>
	''' The eighteen String fields from here to _PagoReingresoPer back the cve columns and start as
	''' Nothing, so a value that was never set reads as Nothing.
	''' </summary>
	Private _TipoFaltas As String
	Private _ValesEfectivo As String
	Private _ValesFiniquito As String
	Private _DescuentoComedor As String
	Private _DosPorcSobreNomina As String
	Private _FaltasPremioAsis As String
	Private _AjusteMensual As String
	Private _AjusteAnual As String
	Private _AjusteIspiAguinaldo As String
	Private _TipofaltasAguin As String
	Private _IncapacidadesAguin As String
	Private _DesglosarIMSS As String
	Private _Desc7DiaConfianza As String
	Private _Desc7DiaSindicato As String
	Private _PagoConfianza As String
	Private _PagoVacaciones As String
	Private _PagoBajasPeriodo As String
	Private _PagoReingresoPer As String
	''' <summary>
	''' The nineteen Double fields from here down back num284 through num302 in declaration order
	''' and default to 0, so an unset amount and a stored zero look the same.
	''' </summary>
	Private _AjusteNeto As Double
	Private _PagoVales As Double
	Private _ValesConfianzaM As Double
	Private _ValesConfianzaPorc As Double
	Private _ValesSindicatoM As Double
	Private _ValesSindicatoPorc As Double
	Private _PagofondoAhorro As Double
	Private _PorcFAConfianza As Double
	Private _PorcFASindicato As Double
	Private _CuotaSindicalM As Double
	Private _CuotaSindicalPorc As Double
	Private _PrimaDominical As Double
	Private _PremioPuntualidad As Double
	Private _SubsNoAcreditable As Double
	Private _RecorrerFaltas4 As Double
	Private _RecorrerFaltas1 As Double
	Private _RecorrerFaltas2 As Double
	Private _RecorrerFaltas3 As Double
	Private _PremioAsistencia As Double

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' The cve numbers skip values, going 272, then 275, then 281, so a column name must be
        ''' taken from its constant and never computed from a neighbour.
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
        ''' <summary>
        ''' cve302 here and num302 for PremioAsistencia share the number 302, and only the prefix
        ''' keeps the two columns apart.
        ''' </summary>
        Public Const DesglosarIMSS As String = "cve302"
        Public Const Desc7DiaConfianza As String = "cve303"
        Public Const Desc7DiaSindicato As String = "cve304"
        Public Const PagoConfianza As String = "cve305"
        Public Const PagoVacaciones As String = "cve306"
        Public Const PagoBajasPeriodo As String = "cve307"
        Public Const PagoReingresoPer As String = "cve308"
        ''' <summary>
        ''' Unlike the cve block, num284 to num302 run without gaps and in the same order as the
        ''' fields.
        ''' </summary>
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
        ''' <summary>
        ''' RecorrerFaltas4 takes num298, below num299 to num301 for RecorrerFaltas1 to
        ''' RecorrerFaltas3. Its name suffix therefore does not follow column order, and a loop that
        ''' adds suffixes 1 to 4 to a base number would land on the wrong columns.
        ''' </summary>
        Public Const RecorrerFaltas4 As String = "num298"
        Public Const RecorrerFaltas1 As String = "num299"
        Public Const RecorrerFaltas2 As String = "num300"
        Public Const RecorrerFaltas3 As String = "num301"
        Public Const PremioAsistencia As String = "num302"
    End Class

    ''' <summary>
    ''' Id maps to Num_Doc, as it does in CLS_ParametrosInfo and in the movement and note classes.
    ''' </summary>
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' The value is kept as raw text, and the setter neither trims nor checks it, so callers
    ''' comparing it must match what was written to cve272.
    ''' </summary>
    Public Property TipoFaltas As String
        Get
            Return _TipoFaltas
        End Get
        Set(value As String)
            _TipoFaltas = value
        End Set
    End Property

    Public Property ValesEfectivo As String
        Get
            Return _ValesEfectivo
        End Get
        Set(value As String)
            _ValesEfectivo = value
        End Set
    End Property

    Public Property ValesFiniquito As String
        Get
            Return _ValesFiniquito
        End Get
        Set(value As String)
            _ValesFiniquito = value
        End Set
    End Property

    Public Property DescuentoComedor As String
        Get
            Return _DescuentoComedor
        End Get
        Set(value As String)
            _DescuentoComedor = value
        End Set
    End Property

    ''' <summary>
    ''' Despite its numeric-looking name, this is a String mapped to cve282 and is not one of the
    ''' Double amounts.
    ''' </summary>
    Public Property DosPorcSobreNomina As String
        Get
            Return _DosPorcSobreNomina
        End Get
        Set(value As String)
            _DosPorcSobreNomina = value
        End Set
    End Property

    Public Property FaltasPremioAsis As String
        Get
            Return _FaltasPremioAsis
        End Get
        Set(value As String)
            _FaltasPremioAsis = value
        End Set
    End Property

    Public Property AjusteMensual As String
        Get
            Return _AjusteMensual
        End Get
        Set(value As String)
            _AjusteMensual = value
        End Set
    End Property

    Public Property AjusteAnual As String
        Get
            Return _AjusteAnual
        End Get
        Set(value As String)
            _AjusteAnual = value
        End Set
    End Property

    Public Property AjusteIspiAguinaldo As String
        Get
            Return _AjusteIspiAguinaldo
        End Get
        Set(value As String)
            _AjusteIspiAguinaldo = value
        End Set
    End Property

    ''' <summary>
    ''' TipofaltasAguin and TipoFaltas are separate columns, cve296 and cve272, so setting one
    ''' leaves the other unchanged.
    ''' </summary>
    Public Property TipofaltasAguin As String
        Get
            Return _TipofaltasAguin
        End Get
        Set(value As String)
            _TipofaltasAguin = value
        End Set
    End Property

    Public Property IncapacidadesAguin As String
        Get
            Return _IncapacidadesAguin
        End Get
        Set(value As String)
            _IncapacidadesAguin = value
        End Set
    End Property

    Public Property DesglosarIMSS As String
        Get
            Return _DesglosarIMSS
        End Get
        Set(value As String)
            _DesglosarIMSS = value
        End Set
    End Property

    Public Property Desc7DiaConfianza As String
        Get
            Return _Desc7DiaConfianza
        End Get
        Set(value As String)
            _Desc7DiaConfianza = value
        End Set
    End Property

    Public Property Desc7DiaSindicato As String
        Get
            Return _Desc7DiaSindicato
        End Get
        Set(value As String)
            _Desc7DiaSindicato = value
        End Set
    End Property

    Public Property PagoConfianza As String
        Get
            Return _PagoConfianza
        End Get
        Set(value As String)
            _PagoConfianza = value
        End Set
    End Property

    Public Property PagoVacaciones As String
        Get
            Return _PagoVacaciones
        End Get
        Set(value As String)
            _PagoVacaciones = value
        End Set
    End Property

    Public Property PagoBajasPeriodo As String
        Get
            Return _PagoBajasPeriodo
        End Get
        Set(value As String)
            _PagoBajasPeriodo = value
        End Set
    End Property

    Public Property PagoReingresoPer As String
        Get
            Return _PagoReingresoPer
        End Get
        Set(value As String)
            _PagoReingresoPer = value
        End Set
    End Property

    ''' <summary>
    ''' AjusteNeto is the first Double and maps to num284. A Double holds binary fractions, so a
    ''' decimal amount such as 0.1 may not compare equal with = after arithmetic.
    ''' </summary>
    Public Property AjusteNeto As Double
        Get
            Return _AjusteNeto
        End Get
        Set(value As Double)
            _AjusteNeto = value
        End Set
    End Property

    Public Property PagoVales As Double
        Get
            Return _PagoVales
        End Get
        Set(value As Double)
            _PagoVales = value
        End Set
    End Property

    ''' <summary>
    ''' ValesConfianzaM and ValesConfianzaPorc are independent Doubles, and nothing keeps them
    ''' consistent with each other; the same holds for the ValesSindicato and CuotaSindical pairs
    ''' below.
    ''' </summary>
    Public Property ValesConfianzaM As Double
        Get
            Return _ValesConfianzaM
        End Get
        Set(value As Double)
            _ValesConfianzaM = value
        End Set
    End Property

    Public Property ValesConfianzaPorc As Double
        Get
            Return _ValesConfianzaPorc
        End Get
        Set(value As Double)
            _ValesConfianzaPorc = value
        End Set
    End Property

    Public Property ValesSindicatoM As Double
        Get
            Return _ValesSindicatoM
        End Get
        Set(value As Double)
            _ValesSindicatoM = value
        End Set
    End Property

    Public Property ValesSindicatoPorc As Double
        Get
            Return _ValesSindicatoPorc
        End Get
        Set(value As Double)
            _ValesSindicatoPorc = value
        End Set
    End Property

    Public Property PagofondoAhorro As Double
        Get
            Return _PagofondoAhorro
        End Get
        Set(value As Double)
            _PagofondoAhorro = value
        End Set
    End Property

    ''' <summary>
    ''' PorcFAConfianza (num291) and PorcFASindicato (num292) are plain Doubles with no range check,
    ''' so a value such as 150 or -5 is stored exactly as given.
    ''' </summary>
    Public Property PorcFAConfianza As Double
        Get
            Return _PorcFAConfianza
        End Get
        Set(value As Double)
            _PorcFAConfianza = value
        End Set
    End Property

    Public Property PorcFASindicato As Double
        Get
            Return _PorcFASindicato
        End Get
        Set(value As Double)
            _PorcFASindicato = value
        End Set
    End Property

    Public Property CuotaSindicalM As Double
        Get
            Return _CuotaSindicalM
        End Get
        Set(value As Double)
            _CuotaSindicalM = value
        End Set
    End Property

    Public Property CuotaSindicalPorc As Double
        Get
            Return _CuotaSindicalPorc
        End Get
        Set(value As Double)
            _CuotaSindicalPorc = value
        End Set
    End Property

    Public Property PrimaDominical As Double
        Get
            Return _PrimaDominical
        End Get
        Set(value As Double)
            _PrimaDominical = value
        End Set
    End Property

    Public Property PremioPuntualidad As Double
        Get
            Return _PremioPuntualidad
        End Get
        Set(value As Double)
            _PremioPuntualidad = value
        End Set
    End Property

    Public Property SubsNoAcreditable As Double
        Get
            Return _SubsNoAcreditable
        End Get
        Set(value As Double)
            _SubsNoAcreditable = value
        End Set
    End Property

    ''' <summary>
    ''' RecorrerFaltas4 comes before RecorrerFaltas1 in field order, property order and column order
    ''' alike.
    ''' </summary>
    Public Property RecorrerFaltas4 As Double
        Get
            Return _RecorrerFaltas4
        End Get
        Set(value As Double)
            _RecorrerFaltas4 = value
        End Set
    End Property

    Public Property RecorrerFaltas1 As Double
        Get
            Return _RecorrerFaltas1
        End Get
        Set(value As Double)
            _RecorrerFaltas1 = value
        End Set
    End Property

    Public Property RecorrerFaltas2 As Double
        Get
            Return _RecorrerFaltas2
        End Get
        Set(value As Double)
            _RecorrerFaltas2 = value
        End Set
    End Property

    Public Property RecorrerFaltas3 As Double
        Get
            Return _RecorrerFaltas3
        End Get
        Set(value As Double)
            _RecorrerFaltas3 = value
        End Set
    End Property

    ''' <summary>
    ''' PremioAsistencia is the last num column, num302, and in storage it is separate from the
    ''' String FaltasPremioAsis at cve291.
    ''' </summary>
    Public Property PremioAsistencia As Double
        Get
            Return _PremioAsistencia
        End Get
        Set(value As Double)
            _PremioAsistencia = value
        End Set
    End Property
End Class

End Namespace
