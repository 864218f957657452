' Holds one receipt record as a flat, mutable set of auto-implemented properties, paired with a
' nested class of string constants that name the data columns those properties correspond to. The
' outer class has no methods, validation or derived values, so whatever fills an instance decides
' which properties get set and in what order. The properties fall into groups: header and
' addressing data, employee and pay-period data, a single perception or deduction line, processing
' and status flags, the Jubilacion, Separacion, OtroPago and Compensacion groups, and ten numeric
' and ten text extra slots each for the Enc and Det prefixes. Every property has a constant of the
' same name in DataBaseFieldNames, and one extra constant has no property at all.
Namespace EntityLayer
    ''' <summary>
    ''' No constructor is declared, so a new instance starts with language defaults: 0 for Integer,
    ''' Decimal and Double, Nothing for String, False for Boolean and Date.MinValue for Date. Code
    ''' that needs to tell an unset value from a real zero or False cannot do it from this class
    ''' alone.
    ''' </summary>
    Public Class CLS_ReciboInfo

#Region "Properties"

        ''' <summary>
        ''' Its column constant is "NUM_DOC", not "Id", so any lookup that builds column names from
        ''' property names will miss this property.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' Folio, Serie and Series_Folios are independent properties, and nothing here combines or
        ''' checks them against each other.
        ''' </summary>
        Public Property Folio As String
        ''' <summary>
        ''' Typed Integer rather than Boolean, so the meaning of each value is left to the code that
        ''' writes and reads it.
        ''' </summary>
        Public Property Procesado As Integer
        Public Property IdOperation As Integer
        ''' <summary>
        ''' The four overtime properties form one group; amount, hours, type and days are stored
        ''' separately and never cross-checked.
        ''' </summary>
        Public Property ImportePagadoHorasExtra As Decimal
        Public Property HorasExtra As Integer
        Public Property TipoHorasExtra As String
        Public Property DiasHorasExtra As Integer
        ''' <summary>
        ''' DiasIncapacidad is Decimal, so fractional days fit, while TipoIncapacidad is an Integer
        ''' code and DescuentoIncapacidad an amount; no relation between them is computed here.
        ''' </summary>
        Public Property DescuentoIncapacidad As Decimal
        Public Property TipoIncapacidad As Integer
        Public Property DiasIncapacidad As Decimal
        ''' <summary>
        ''' The exempt and taxed amounts are kept apart, and nothing in the class adds them or
        ''' compares them with Total.
        ''' </summary>
        Public Property ImporteExento As Decimal
        Public Property ImporteGravado As Decimal
        Public Property Concepto As String
        Public Property Clave As String
        ''' <summary>
        ''' TipoPercepcion_Deduccion and TipoMovimiento are free-form strings, with no fixed set of
        ''' allowed values enforced here.
        ''' </summary>
        Public Property TipoPercepcion_Deduccion As String
        Public Property TipoMovimiento As String
        Public Property SalarioDiarioIntegrado As Decimal
        Public Property RiesgoPuesto As String
        Public Property SalarioBaseCotApor As Decimal
        Public Property PeriodicidadPago As String
        Public Property TipoJornada As String
        Public Property TipoContrato As String
        Public Property Puesto As String
        Public Property Antiguedad As Integer
        ''' <summary>
        ''' Date is a value type, so an employment start date that was never assigned reads as
        ''' January 1 of year 1 rather than Nothing.
        ''' </summary>
        Public Property FechaInicioRelLaboral As Date
        Public Property Banco As String
        Public Property CuentaBancaria As String
        Public Property CLABE As String
        Public Property Departamento As String
        ''' <summary>
        ''' NumDiasPagados is Decimal, so partial days are representable; the pay-period dates below
        ''' are not checked for order or consistency with this count.
        ''' </summary>
        Public Property NumDiasPagados As Decimal
        Public Property FechaFinalPago As Date
        Public Property FechaInicialPago As Date
        Public Property FechaPago As Date
        Public Property NumSeguridadSocial As String
        Public Property TipoRegimen As String
        Public Property CURP As String
        Public Property NumEmpleado As String
        Public Property RegistroPatronal As String
        ''' <summary>
        ''' Total, IVAImporte and Subtotal are each set on their own; the class never derives Total
        ''' from the other two.
        ''' </summary>
        Public Property Total As Decimal
        Public Property IVAImporte As Integer
        Public Property Subtotal As Decimal
        ''' <summary>
        ''' The address and contact strings from here down to RazonSocial stay Nothing until
        ''' assigned, so consumers that concatenate or trim them must allow for that.
        ''' </summary>
        Public Property Email As String
        Public Property CodigoPostal As String
        Public Property Pais As String
        Public Property Estado As String
        Public Property Municipio As String
        Public Property Referencia As String
        Public Property Localidad As String
        Public Property Colonia As String
        Public Property NoExterior As String
        Public Property Calle As String
        Public Property RazonSocial As String
        Public Property RFC As String
        ''' <summary>
        ''' NoControl, TipodeCambio and Sucursal are numeric while Moneda and Serie are strings; the
        ''' types here fix how values must be converted when a record is filled.
        ''' </summary>
        Public Property NoControl As Integer
        Public Property TipodeCambio As Integer
        Public Property Moneda As String
        Public Property Sucursal As Integer
        Public Property Serie As String
        ''' <summary>
        ''' IdBitacora and ErrorMessage sit next to the processing flag and hold status information
        ''' for the record; both start empty (0 and Nothing).
        ''' </summary>
        Public Property IdBitacora As Integer
        Public Property ErrorMessage As String
        ''' <summary>
        ''' Unlike NoExterior, which is a String, NoInterior is an Integer, so any value assigned to
        ''' it must first convert to a whole number.
        ''' </summary>
        Public Property NoInterior As Integer
        Public Property MetodoPago As String
        Public Property CondicionesDePago As String
        Public Property FormaPago As String
        Public Property ClaveNomina As String
        Public Property ConceptoPago As String
        ''' <summary>
        ''' ComprobanteId and ComprobanteBookId default to 0 until something assigns them.
        ''' </summary>
        Public Property ComprobanteId As Integer
        Public Property ComprobanteBookId As Integer
        ''' <summary>
        ''' IsCanceled, IsInGuardata and IsCancelledInGuardata are three separate Booleans; no rule
        ''' here keeps them mutually consistent, so any combination can be stored.
        ''' </summary>
        Public Property IsCanceled As Boolean
        Public Property Series_Folios As String
        Public Property Version As String
        Public Property IsInGuardata As Boolean
        Public Property IsCancelledInGuardata As Boolean
        ''' <summary>
        ''' TipoNomina through SubPorcentajeTiempo are the payroll header fields, all plain values
        ''' with no checks on format or range.
        ''' </summary>
        Public Property TipoNomina As String
        Public Property EmisorCurp As String
        Public Property RfcPatronOrigen As String
        Public Property OrigenRecurso As String
        Public Property MontoRecursoPropio As Decimal
        Public Property Sindicalizado As String
        Public Property ClaveEntFed As String
        Public Property SubRFCLabora As String
        Public Property SubPorcentajeTiempo As Decimal
        ''' <summary>
        ''' The two Accion amounts are stored side by side, and no difference between them is
        ''' computed in this class.
        ''' </summary>
        Public Property AccionValorMercado As Decimal
        Public Property AccionPrecioAlOtorgarse As Decimal
        ''' <summary>
        ''' The Jubilacion properties map to constants whose column text uses the shorter "Jub"
        ''' prefix instead of the full property name.
        ''' </summary>
        Public Property JubilacionTotalPagado As Decimal
        Public Property JubilacionTotalPacialidad As Decimal
        Public Property JubilacionMontoDiario As Decimal
        Public Property JubilacionIngresoAcumulable As Decimal
        Public Property JubilacionIngresoNoAcumulable As Decimal
        ''' <summary>
        ''' The Separacion properties likewise map to columns prefixed "Sep";
        ''' SeparacionNumAniosServicio is the only Integer in this group.
        ''' </summary>
        Public Property SeparacionTotalPagado As Decimal
        Public Property SeparacionNumAniosServicio As Integer
        Public Property SeparacionUltimoSueldoMensOrd As Decimal
        Public Property SeparacionIngresoAcumulable As Decimal
        Public Property SeparacionIngresoNoAcumulable As Decimal
        ''' <summary>
        ''' The OtroPago properties describe a single other-payment line per instance, so a record
        ''' holding several such lines needs several instances.
        ''' </summary>
        Public Property TipoOtroPago As String
        Public Property OtroPagoClave As String
        Public Property OtroPagoConcepto As String
        Public Property OtroPagoImporte As Decimal
        Public Property OtroPagoSubsidioCausado As Decimal
        ''' <summary>
        ''' CompensacionAnio is an Integer year, while the other two compensation values are Decimal
        ''' amounts.
        ''' </summary>
        Public Property CompensacionSaldoAFavor As Decimal
        Public Property CompensacionAnio As Integer
        Public Property CompensacionRemanenteSalFav As Decimal

        ''' <summary>
        ''' The four espirit_ strings have matching constants; the constant espirit_sueldodiario has
        ''' no property here.
        ''' </summary>
        Public Property espirit_empresa As String
        Public Property espirit_sucursal As String
        Public Property espirit_tiponomina As String
        Public Property espirit_periodo As String

        ''' <summary>
        ''' TipoRelacion and UUID are plain strings with no format checking.
        ''' </summary>
        Public Property TipoRelacion As String
        Public Property UUID As String

        ''' <summary>
        ''' These are Double, a binary floating type unlike the Decimal amounts above, so a value
        ''' such as 0.1 is held only approximately; they are declared from 10 down to 1, which has
        ''' no effect on access.
        ''' </summary>
        Public Property EncExtraNumerico10 As Double
        Public Property EncExtraNumerico9 As Double
        Public Property EncExtraNumerico8 As Double
        Public Property EncExtraNumerico7 As Double
        Public Property EncExtraNumerico6 As Double
        Public Property EncExtraNumerico5 As Double
        Public Property EncExtraNumerico4 As Double
        Public Property EncExtraNumerico3 As Double
        Public Property EncExtraNumerico2 As Double
        Public Property EncExtraNumerico1 As Double

        ''' <summary>
        ''' Ten free-text Enc slots, declared from 10 down to 1; each one stays Nothing unless
        ''' assigned.
        ''' </summary>
        Public Property EncObservaciones10 As String
        Public Property EncObservaciones9 As String
        Public Property EncObservaciones8 As String
        Public Property EncObservaciones7 As String
        Public Property EncObservaciones6 As String
        Public Property EncObservaciones5 As String
        Public Property EncObservaciones4 As String
        Public Property EncObservaciones3 As String
        Public Property EncObservaciones2 As String
        Public Property EncObservaciones1 As String

        ''' <summary>
        ''' In this Det group, DetExtraNumerico9 and DetExtraNumerico4 are declared String while the
        ''' other eight are Double, so code filling the group must handle those two as text.
        ''' </summary>
        Public Property DetExtraNumerico10 As Double
        Public Property DetExtraNumerico9 As String
        Public Property DetExtraNumerico8 As Double
        Public Property DetExtraNumerico7 As Double
        Public Property DetExtraNumerico6 As Double
        Public Property DetExtraNumerico5 As Double
        Public Property DetExtraNumerico4 As String
        Public Property DetExtraNumerico3 As Double
        Public Property DetExtraNumerico2 As Double
        Public Property DetExtraNumerico1 As Double

        ''' <summary>
        ''' Ten free-text Det slots, matched one to one by the DetObservaciones constants below.
        ''' </summary>
        Public Property DetObservaciones10 As String
        Public Property DetObservaciones9 As String
        Public Property DetObservaciones8 As String
        Public Property DetObservaciones7 As String
        Public Property DetObservaciones6 As String
        Public Property DetObservaciones5 As String
        Public Property DetObservaciones4 As String
        Public Property DetObservaciones3 As String
        Public Property DetObservaciones2 As String
        Public Property DetObservaciones1 As String

#End Region

        ''' <summary>
        ''' Public Const values are compile-time constants, and the compiler copies them into each
        ''' assembly that references them, so changing a column name here means rebuilding every
        ''' such consumer. Most values equal their constant's name; the exceptions are Id, the
        ''' Jubilacion and Separacion groups, and espirit_sueldodiario.
        ''' </summary>
        Public Class DataBaseFieldNames

            ''' <summary>
            ''' The one property whose column name has no textual link to it; code mapping by name
            ''' must use this constant instead of the property name.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            ''' <summary>
            ''' Listed in a different order from the properties, so the position of a constant says
            ''' nothing about the position of its property or column.
            ''' </summary>
            Public Const Series_Folios As String = "Series_Folios"
            Public Const IdOperation As String = "IdOperation"
            Public Const Serie As String = "Serie"
            Public Const Folio As String = "Folio"
            Public Const Sucursal As String = "Sucursal"
            Public Const Moneda As String = "Moneda"
            Public Const TipodeCambio As String = "TipodeCambio"
            Public Const Version As String = "Version"
            Public Const NoControl As String = "NoControl"
            Public Const RFC As String = "RFC"
            Public Const RazonSocial As String = "RazonSocial"
            Public Const Calle As String = "Calle"
            Public Const NoExterior As String = "NoExterior"
            Public Const NoInterior As String = "NoInterior"
            Public Const Referencia As String = "Referencia"
            Public Const Colonia As String = "Colonia"
            Public Const Localidad As String = "Localidad"
            Public Const Municipio As String = "Municipio"
            Public Const Estado As String = "Estado"
            Public Const Pais As String = "Pais"
            Public Const CodigoPostal As String = "CodigoPostal"
            Public Const Email As String = "Email"
            Public Const Subtotal As String = "Subtotal"
            Public Const IVAImporte As String = "IVAImporte"
            Public Const Total As String = "Total"
            Public Const RegistroPatronal As String = "RegistroPatronal"
            Public Const NumEmpleado As String = "NumEmpleado"
            Public Const CURP As String = "CURP"
            Public Const TipoRegimen As String = "TipoRegimen"
            Public Const NumSeguridadSocial As String = "NumSeguridadSocial"
            Public Const FechaPago As String = "FechaPago"
            Public Const FechaInicialPago As String = "FechaInicialPago"
            Public Const FechaFinalPago As String = "FechaFinalPago"
            Public Const NumDiasPagados As String = "NumDiasPagados"
            Public Const Departamento As String = "Departamento"
            Public Const CLABE As String = "CLABE"
            Public Const Banco As String = "Banco"
            Public Const FechaInicioRelLaboral As String = "FechaInicioRelLaboral"
            Public Const Antiguedad As String = "Antiguedad"
            Public Const Puesto As String = "Puesto"
            Public Const TipoContrato As String = "TipoContrato"
            Public Const TipoJornada As String = "TipoJornada"
            Public Const PeriodicidadPago As String = "PeriodicidadPago"
            Public Const SalarioBaseCotApor As String = "SalarioBaseCotApor"
            Public Const RiesgoPuesto As String = "RiesgoPuesto"
            Public Const SalarioDiarioIntegrado As String = "SalarioDiarioIntegrado"
            Public Const TipoMovimiento As String = "TipoMovimiento"
            Public Const TipoPercepcion_Deduccion As String = "TipoPercepcion_Deduccion"
            Public Const Clave As String = "Clave"
            Public Const Concepto As String = "Concepto"
            Public Const ImporteGravado As String = "ImporteGravado"
            Public Const ImporteExento As String = "ImporteExento"
            Public Const DiasIncapacidad As String = "DiasIncapacidad"
            Public Const TipoIncapacidad As String = "TipoIncapacidad"
            Public Const DescuentoIncapacidad As String = "DescuentoIncapacidad"
            Public Const DiasHorasExtra As String = "DiasHorasExtra"
            Public Const TipoHorasExtra As String = "TipoHorasExtra"
            Public Const HorasExtra As String = "HorasExtra"
            Public Const ImportePagadoHorasExtra As String = "ImportePagadoHorasExtra"
            Public Const Procesado As String = "Procesado"
            Public Const IdBitacora As String = "IdBitacora"
            Public Const ErrorMessage As String = "ErrorMessage"
            Public Const MetodoPago As String = "MetodoPago"
            Public Const CondicionesDePago As String = "CondicionesDePago"
            Public Const FormaPago As String = "FormaPago"
            Public Const ClaveNomina As String = "ClaveNomina"
            Public Const ConceptoPago As String = "ConceptoPago"
            Public Const ComprobanteId As String = "ComprobanteId"
            Public Const ComprobanteBookId As String = "ComprobanteBookId"
            Public Const IsCanceled As String = "IsCanceled"
            Public Const IsInGuardata As String = "IsInGuardata"
            Public Const IsCancelledInGuardata As String = "IsCancelledInGuardata"
            Public Const CuentaBancaria As String = "CuentaBancaria"
            Public Const TipoNomina As String = "TipoNomina"
            Public Const EmisorCurp As String = "EmisorCurp"
            Public Const RfcPatronOrigen As String = "RfcPatronOrigen"
            Public Const OrigenRecurso As String = "OrigenRecurso"
            Public Const MontoRecursoPropio As String = "MontoRecursoPropio"
            Public Const Sindicalizado As String = "Sindicalizado"
            Public Const ClaveEntFed As String = "ClaveEntFed"
            Public Const SubRFCLabora As String = "SubRFCLabora"
            Public Const SubPorcentajeTiempo As String = "SubPorcentajeTiempo"
            Public Const AccionValorMercado As String = "AccionValorMercado"
            Public Const AccionPrecioAlOtorgarse As String = "AccionPrecioAlOtorgarse"
            ''' <summary>
            ''' The Jubilacion constants drop the long prefix; JubilacionTotalPacialidad maps to
            ''' "JubTotalParcialidad", so the constant's name and its value differ in spelling as
            ''' well as in prefix.
            ''' </summary>
            Public Const JubilacionTotalPagado As String = "JubTotalPagado"
            Public Const JubilacionTotalPacialidad As String = "JubTotalParcialidad"
            Public Const JubilacionMontoDiario As String = "JubMontoDiario"
            Public Const JubilacionIngresoAcumulable As String = "JubIngresoAcumulable"
            Public Const JubilacionIngresoNoAcumulable As String = "JubIngresoNoAcumulable"
            ''' <summary>
            ''' The Separacion constants use the "Sep" prefix; for example,
            ''' SeparacionNumAniosServicio maps to "SepNumAniosServicio".
            ''' </summary>
            Public Const SeparacionTotalPagado As String = "SepTotalPagado"
            Public Const SeparacionNumAniosServicio As String = "SepNumAniosServicio"
            Public Const SeparacionUltimoSueldoMensOrd As String = "SepUltimoSueldoMensOrd"
            Public Const SeparacionIngresoAcumulable As String = "SepIngresoAcumulable"
            Public Const SeparacionIngresoNoAcumulable As String = "SepIngresoNoAcumulable"
            Public Const TipoOtroPago As String = "TipoOtroPago"
            Public Const OtroPagoClave As String = "OtroPagoClave"
            Public Const OtroPagoConcepto As String = "OtroPagoConcepto"
            Public Const OtroPagoImporte As String = "OtroPagoImporte"
            Public Const OtroPagoSubsidioCausado As String = "OtroPagoSubsidioCausado"
            Public Const CompensacionSaldoAFavor As String = "CompensacionSaldoAFavor"
            Public Const CompensacionAnio As String = "CompensacionAnio"
            Public Const CompensacionRemanenteSalFav As String = "CompensacionRemanenteSalFav"
            ''' <summary>
            ''' The first four espirit_ constants have values equal to their names and match the
            ''' espirit_ properties.
            ''' </summary>
            Public Const espirit_empresa As String = "espirit_empresa"
            Public Const espirit_sucursal As String = "espirit_sucursal"
            Public Const espirit_tiponomina As String = "espirit_tiponomina"
            Public Const espirit_periodo As String = "espirit_periodo"
            ''' <summary>
            ''' Has no matching property, and its value "SUELDO_DIARIO" does not follow the espirit_
            ''' naming the other four use.
            ''' </summary>
            Public Const espirit_sueldodiario As String = "SUELDO_DIARIO"

            ''' <summary>
            ''' TipoRelacion and UUID map to columns of the same name.
            ''' </summary>
            Public Const TipoRelacion As String = "TipoRelacion"
            Public Const UUID As String = "UUID"
            ''' <summary>
            ''' The Enc numeric constants run from 1 up to 10, the reverse of the property
            ''' declarations, and each value equals its name.
            ''' </summary>
            Public Const EncExtraNumerico1 As String = "EncExtraNumerico1"
            Public Const EncExtraNumerico2 As String = "EncExtraNumerico2"
            Public Const EncExtraNumerico3 As String = "EncExtraNumerico3"
            Public Const EncExtraNumerico4 As String = "EncExtraNumerico4"
            Public Const EncExtraNumerico5 As String = "EncExtraNumerico5"
            Public Const EncExtraNumerico6 As String = "EncExtraNumerico6"
            Public Const EncExtraNumerico7 As String = "EncExtraNumerico7"
            Public Const EncExtraNumerico8 As String = "EncExtraNumerico8"
            Public Const EncExtraNumerico9 As String = "EncExtraNumerico9"
            Public Const EncExtraNumerico10 As String = "EncExtraNumerico10"

            ''' <summary>
            ''' Each value equals its name, including DetExtraNumerico4 and DetExtraNumerico9, whose
            ''' properties are String.
            ''' </summary>
            Public Const DetExtraNumerico1 As String = "DetExtraNumerico1"
            Public Const DetExtraNumerico2 As String = "DetExtraNumerico2"
            Public Const DetExtraNumerico3 As String = "DetExtraNumerico3"
            Public Const DetExtraNumerico4 As String = "DetExtraNumerico4"
            Public Const DetExtraNumerico5 As String = "DetExtraNumerico5"
            Public Const DetExtraNumerico6 As String = "DetExtraNumerico6"
            Public Const DetExtraNumerico7 As String = "DetExtraNumerico7"
            Public Const DetExtraNumerico8 As String = "DetExtraNumerico8"
            Public Const DetExtraNumerico9 As String = "DetExtraNumerico9"
            Public Const DetExtraNumerico10 As String = "DetExtraNumerico10"

            ''' <summary>
            ''' The Enc text constants map one to one onto the EncObservaciones properties, with
            ''' column text equal to the name.
            ''' </summary>
            Public Const EncObservaciones1 As String = "EncObservaciones1"
            Public Const EncObservaciones2 As String = "EncObservaciones2"
            Public Const EncObservaciones3 As String = "EncObservaciones3"
            Public Const EncObservaciones4 As String = "EncObservaciones4"
            Public Const EncObservaciones5 As String = "EncObservaciones5"
            Public Const EncObservaciones6 As String = "EncObservaciones6"
            Public Const EncObservaciones7 As String = "EncObservaciones7"
            Public Const EncObservaciones8 As String = "EncObservaciones8"
            Public Const EncObservaciones9 As String = "EncObservaciones9"
            Public Const EncObservaciones10 As String = "EncObservaciones10"

            ''' <summary>
            ''' The last group: the ten Det text constants, each with column text equal to its name
            ''' and a matching DetObservaciones property.
            ''' </summary>
            Public Const DetObservaciones1 As String = "DetObservaciones1"
            Public Const DetObservaciones2 As String = "DetObservaciones2"
            Public Const DetObservaciones3 As String = "DetObservaciones3"
            Public Const DetObservaciones4 As String = "DetObservaciones4"
            Public Const DetObservaciones5 As String = "DetObservaciones5"
            Public Const DetObservaciones6 As String = "DetObservaciones6"
            Public Const DetObservaciones7 As String = "DetObservaciones7"
            Public Const DetObservaciones8 As String = "DetObservaciones8"
            Public Const DetObservaciones9 As String = "DetObservaciones9"
            Public Const DetObservaciones10 As String = "DetObservaciones10"

        End Class

    End Class

End Namespace
