' Stand-in for CFDLib (outside CFDI library): the entities of the SAT payroll complement 1.2
' (http://www.sat.gob.mx/nomina12) as CFDLib.Entities.Complementos.Nomina12 names them. Only the members that the
' suite's callers read or fill (054 CLS_ImportNomiva_BAL through Facturak's CLS_ReciboBAL.CreateNomina12Object3_3_List;
' ReciboNETCore's NominaBLL, which builds them from the receipts to stamp; CFD40, which writes them in the CFDI).
Namespace CFDLib.Entities.Complementos.Nomina12

    ''' <summary>Nodo nomina12:Nomina de un comprobante.</summary>
    Public Class NominaEntity
        ''' <summary>
        ''' Plain data holders with one class per nomina12 node. A NominaEntity reaches the others
        ''' through its Emisor, Receptor, Percepciones, Deducciones, OtrosPagos and Incapacidades
        ''' properties, and further down to nodes such as HorasExtra, SubsidioAlEmpleo and
        ''' CompensacionSaldosAFavor. No property has a default, a check or a serialization
        ''' attribute, so every nested node and list stays Nothing until a caller sets it.
        ''' </summary>
        Public Property Version As String
        Public Property TipoNomina As String
        Public Property FechaPago As Date
        Public Property FechaInicialPago As Date
        Public Property FechaFinalPago As Date
        Public Property NumDiasPagados As Decimal
        Public Property TotalPercepciones As Decimal
        Public Property TotalDeducciones As Decimal
        Public Property TotalOtrosPagos As Decimal
        ''' <summary>Neto del recibo (percepciones + otros pagos - deducciones); no es atributo del nodo.</summary>
        Public Property Total As Decimal
        Public Property Emisor As EmisorEntity
        Public Property Receptor As ReceptorEntity
        Public Property Percepciones As PercepcionesEntity
        Public Property Deducciones As DeduccionesEntity
        Public Property OtrosPagos As List(Of OtroPagoEntity)
        Public Property Incapacidades As List(Of IncapacidadEntity)
    End Class

    ''' <summary>Nodo nomina12:Emisor.</summary>
    Public Class EmisorEntity
        Public Property Curp As String
        Public Property RegistroPatronal As String
        Public Property RfcPatronOrigen As String
        Public Property EntidadSNCF As EntidadSNCFEntity
    End Class

    ''' <summary>Nodo nomina12:EntidadSNCF (entidades con recursos federales).</summary>
    Public Class EntidadSNCFEntity
        Public Property OrigenRecurso As String
        Public Property MontoRecursoPropio As Decimal
    End Class

    ''' <summary>Nodo nomina12:Receptor (el trabajador).</summary>
    Public Class ReceptorEntity
        Public Property Curp As String
        Public Property NumSeguridadSocial As String
        Public Property FechaInicioRelLaboral As Date
        Public Property Antigüedad As String
        Public Property TipoContrato As String
        Public Property Sindicalizado As String
        Public Property TipoJornada As String
        Public Property TipoRegimen As String
        Public Property NumEmpleado As String
        Public Property Departamento As String
        Public Property Puesto As String
        ''' <summary>Nothing cuando el comprobante no trae el atributo.</summary>
        Public Property RiesgoPuesto As String
        Public Property PeriodicidadPago As String
        Public Property Banco As String
        Public Property CuentaBancaria As String
        Public Property SalarioBaseCotApor As Decimal
        Public Property SalarioDiarioIntegrado As Decimal
        Public Property ClaveEntFed As String
        Public Property SubContrataciones As List(Of SubContratacionEntity)
    End Class

    ''' <summary>Nodo nomina12:SubContratacion.</summary>
    Public Class SubContratacionEntity
        Public Property RfcLabora As String
        Public Property PorcentajeTiempo As Decimal
    End Class

    ''' <summary>Nodo nomina12:Percepciones con sus totales.</summary>
    Public Class PercepcionesEntity
        Public Property TotalSueldos As Decimal
        Public Property TotalGravado As Decimal
        Public Property TotalExento As Decimal
        Public Property TotalSeparacionIndemnizacion As Decimal
        Public Property TotalJubilacionPensionRetiro As Decimal
        Public Property Percepciones As List(Of PercepcionEntity)
        Public Property JubilacionPensionRetiro As JubilacionPensionRetiroEntity
        Public Property SeparacionIndemnizacion As SeparacionIndemnizacionEntity
    End Class

    ''' <summary>Nodo nomina12:JubilacionPensionRetiro.</summary>
    Public Class JubilacionPensionRetiroEntity
        Public Property TotalUnaExhibicion As Decimal
        Public Property TotalParcialidad As Decimal
        Public Property MontoDiario As Decimal
        Public Property IngresoAcumulable As Decimal
        Public Property IngresoNoAcumulable As Decimal
    End Class

    ''' <summary>Nodo nomina12:SeparacionIndemnizacion.</summary>
    Public Class SeparacionIndemnizacionEntity
        Public Property TotalPagado As Decimal
        Public Property NumAñosServicio As Integer
        Public Property UltimoSueldoMensOrd As Decimal
        Public Property IngresoAcumulable As Decimal
        Public Property IngresoNoAcumulable As Decimal
    End Class

    ''' <summary>Nodo nomina12:Percepcion.</summary>
    Public Class PercepcionEntity
        Public Property TipoPercepcion As String
        Public Property Clave As String
        Public Property Concepto As String
        Public Property ImporteGravado As Decimal
        Public Property ImporteExento As Decimal
        Public Property HorasExtra As List(Of HorasExtraEntity)
    End Class

    ''' <summary>Nodo nomina12:HorasExtra.</summary>
    Public Class HorasExtraEntity
        Public Property Dias As Integer
        Public Property TipoHoras As String
        Public Property HorasExtra As Integer
        Public Property ImportePagado As Decimal
    End Class

    ''' <summary>Nodo nomina12:Deducciones con sus totales.</summary>
    Public Class DeduccionesEntity
        Public Property TotalOtrasDeducciones As Decimal
        Public Property TotalImpuestosRetenidos As Decimal
        Public Property Deducciones As List(Of DeduccionEntity)
    End Class

    ''' <summary>Nodo nomina12:Deduccion.</summary>
    Public Class DeduccionEntity
        Public Property TipoDeduccion As String
        Public Property Clave As String
        Public Property Concepto As String
        Public Property Importe As Decimal
    End Class

    ''' <summary>Nodo nomina12:OtroPago.</summary>
    Public Class OtroPagoEntity
        Public Property TipoOtroPago As String
        Public Property Clave As String
        Public Property Concepto As String
        Public Property Importe As Decimal
        ''' <summary>Nothing cuando el pago no trae nomina12:SubsidioAlEmpleo.</summary>
        Public Property SubsidioAlEmpleo As SubsidioAlEmpleoEntity
        Public Property CompensacionSaldosAFavor As CompensacionSaldosAFavorEntity
    End Class

    ''' <summary>Nodo nomina12:CompensacionSaldosAFavor.</summary>
    Public Class CompensacionSaldosAFavorEntity
        Public Property SaldoAFavor As Decimal
        Public Property Año As Integer
        Public Property RemanenteSalFav As Decimal
    End Class

    ''' <summary>Nodo nomina12:SubsidioAlEmpleo.</summary>
    Public Class SubsidioAlEmpleoEntity
        Public Property SubsidioCausado As Decimal
    End Class

    ''' <summary>Nodo nomina12:Incapacidad.</summary>
    Public Class IncapacidadEntity
        Public Property DiasIncapacidad As Integer
        Public Property TipoIncapacidad As String
        Public Property ImporteMonetario As Decimal
    End Class

End Namespace
