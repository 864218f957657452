' Stand-in: Facturak's CLS_ReciboInfo (LORVAVEX.MINETRA.Satelites.Facturak.Entity).
' Only the fields 014's CLS_ImportarXMLEspiritDAL reads; names and types as in ReciboNETCore's own
' CLS_ReciboInfo (018_.../EntityLayer/CLS_ReciboInfo.vb), plus DeduccionImporte.
Namespace Entity
    ''' <summary>
    ''' Un renglón plano de un recibo de nómina (complemento Nómina) de un CFDI: el trabajador, el periodo de pago
    ''' y una línea de percepción, deducción u otro pago (TipoMovimiento). Un String sin asignar queda en Nothing,
    ''' un número en 0 y una fecha en Date.MinValue.
    ''' </summary>
    Public Class CLS_ReciboInfo

        Public Property Version As String
        Public Property RegistroPatronal As String
        Public Property RazonSocial As String
        Public Property MetodoPago As String
        Public Property Total As Decimal

        ' Trabajador
        Public Property NumEmpleado As String
        Public Property RFC As String
        Public Property CURP As String
        Public Property NumSeguridadSocial As String
        Public Property Departamento As String
        Public Property Puesto As String
        Public Property TipoContrato As String
        Public Property Sindicalizado As String
        Public Property FechaInicioRelLaboral As Date
        Public Property SalarioBaseCotApor As Decimal
        Public Property SalarioDiarioIntegrado As Decimal
        Public Property Banco As String
        Public Property CuentaBancaria As String
        Public Property CLABE As String
        Public Property Email As String
        Public Property Calle As String
        Public Property NoExterior As String
        Public Property Colonia As String
        Public Property Localidad As String
        Public Property Municipio As String
        Public Property Estado As String
        Public Property CodigoPostal As String

        ' Periodo
        Public Property PeriodicidadPago As String
        Public Property FechaPago As Date
        Public Property FechaInicialPago As Date
        Public Property FechaFinalPago As Date

        ' Línea del recibo: TipoMovimiento P (percepción), D (deducción) u O (otro pago)
        Public Property TipoMovimiento As String
        Public Property TipoPercepcion_Deduccion As String
        Public Property Clave As String
        Public Property Concepto As String
        Public Property ConceptoPago As String
        Public Property ImporteGravado As Decimal
        Public Property ImporteExento As Decimal
        Public Property DeduccionImporte As Decimal
        Public Property TipoOtroPago As String
        Public Property OtroPagoClave As String
        Public Property OtroPagoConcepto As String
        Public Property OtroPagoImporte As Decimal

    End Class
End Namespace
