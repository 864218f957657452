' Reads the payroll complements (nomina 1.2) of a stamped CFDI 3.3 or 4.0 voucher into
' NominaEntity objects. Both public overloads collect the voucher's complement XmlElement nodes
' and pass them to CreateNominaList, which keeps only Nomina elements in the nomina12 namespace
' and maps each through CreateNomina. CreateNomina finds child sections with Hijo and Hijos and
' reads attributes through Texto, Importe and Fecha. Those helpers turn a missing attribute into
' Nothing, 0 or Date.MinValue. The DataSet argument is never read.
Imports System.Globalization
Imports CFDLib.Entities.Complementos.Nomina12

Namespace Business
    ''' <summary>
    ''' Recibos de nómina timbrados: el complemento de nómina 1.2 (http://www.sat.gob.mx/nomina12) de un
    ''' comprobante como objetos.
    ''' </summary>
    Public Class CLS_ReciboBAL

        ''' <summary>
        ''' Hijos also filters on this namespace, so a child element with the right local name but
        ''' another namespace is ignored.
        ''' </summary>
        Public Const NamespaceNomina12 As String = "http://www.sat.gob.mx/nomina12"

        ''' <summary>
        ''' Un NominaEntity por cada nodo nomina12:Nomina de los complementos del comprobante CFDI 3.3, en el orden
        ''' del documento; lista vacía si no trae ninguno. Los datos salen del comprobante: el DataSet (el XML
        ''' leído con ReadXml, o vacío) no se consulta.
        ''' </summary>
        Public Function CreateNomina12Object3_3_List(ByVal dsCFD As DataSet, ByVal Comprobante As EntityObjects.cfdv3_3.Comprobante) As List(Of NominaEntity)
            Dim Nodos As New List(Of XmlElement)
            ' In 3.3 Complemento is a collection; each entry's Any elements are appended in
            ' document order, and null entries or null Any lists are skipped, so a voucher without
            ' complements yields an empty list rather than an error.
            If Comprobante IsNot Nothing AndAlso Comprobante.Complemento IsNot Nothing Then
                For Each Complemento As EntityObjects.cfdv3_3.ComprobanteComplemento In Comprobante.Complemento
                    If Complemento IsNot Nothing AndAlso Complemento.Any IsNot Nothing Then Nodos.AddRange(Complemento.Any)
                Next
            End If
            Return CreateNominaList(Nodos)
        End Function

        ''' <summary>
        ''' Lo mismo para un comprobante CFDI 4.0 (su único nodo Complemento).
        ''' </summary>
        Public Function CreateNomina12Object3_3_List(ByVal dsCFD As DataSet, ByVal Comprobante As CFDlibSerializer.Entities.Cfd40.Comprobante) As List(Of NominaEntity)
            Dim Nodos As New List(Of XmlElement)
            ' In 4.0 Complemento is a single node, so its Any list is taken whole.
            If Comprobante IsNot Nothing AndAlso Comprobante.Complemento IsNot Nothing AndAlso Comprobante.Complemento.Any IsNot Nothing Then
                Nodos.AddRange(Comprobante.Complemento.Any)
            End If
            Return CreateNominaList(Nodos)
        End Function

        Private Function CreateNominaList(ByVal Nodos As IEnumerable(Of XmlElement)) As List(Of NominaEntity)
            Dim Lista As New List(Of NominaEntity)
            Try
                For Each Nodo As XmlElement In Nodos
                    ' Other complements sharing the same Any list fail this
                    ' local-name-plus-namespace check and are skipped.
                    If Nodo IsNot Nothing AndAlso Nodo.LocalName = "Nomina" AndAlso Nodo.NamespaceURI = NamespaceNomina12 Then
                        Lista.Add(CreateNomina(Nodo))
                    End If
                Next
            Catch ex As Exception
                ' A parse failure in any Nomina aborts the whole list, so no partial result is
                ' returned; the inner exception is kept for the original stack.
                Throw New Exception(String.Format("CreateNomina12Object3_3_List: {0}", ex.Message), ex)
            End Try
            Return Lista
        End Function

        ''' <summary>
        ''' A section that is absent leaves its property unset. A section that is present but has no
        ''' items gets an empty list, so callers can tell "absent" from "present without items".
        ''' </summary>
        Private Function CreateNomina(ByVal Nodo As XmlElement) As NominaEntity
            Dim Nomina As New NominaEntity With {
                .Version = Texto(Nodo, "Version"),
                .TipoNomina = Texto(Nodo, "TipoNomina"),
                .FechaPago = Fecha(Nodo, "FechaPago"),
                .FechaInicialPago = Fecha(Nodo, "FechaInicialPago"),
                .FechaFinalPago = Fecha(Nodo, "FechaFinalPago"),
                .NumDiasPagados = Importe(Nodo, "NumDiasPagados"),
                .TotalPercepciones = Importe(Nodo, "TotalPercepciones"),
                .TotalDeducciones = Importe(Nodo, "TotalDeducciones"),
                .TotalOtrosPagos = Importe(Nodo, "TotalOtrosPagos")}

            ' Only the first Emisor is used, and only its RegistroPatronal is read.
            Dim NodoEmisor As XmlElement = Hijo(Nodo, "Emisor")
            If NodoEmisor IsNot Nothing Then
                Nomina.Emisor = New EmisorEntity With {.RegistroPatronal = Texto(NodoEmisor, "RegistroPatronal")}
            End If

            Dim NodoReceptor As XmlElement = Hijo(Nodo, "Receptor")
            If NodoReceptor IsNot Nothing Then
                Nomina.Receptor = New ReceptorEntity With {
                    .Curp = Texto(NodoReceptor, "Curp"),
                    .NumSeguridadSocial = Texto(NodoReceptor, "NumSeguridadSocial"),
                    .FechaInicioRelLaboral = Fecha(NodoReceptor, "FechaInicioRelLaboral"),
                    .Antigüedad = Texto(NodoReceptor, "Antigüedad"),
                    .TipoContrato = Texto(NodoReceptor, "TipoContrato"),
                    .Sindicalizado = Texto(NodoReceptor, "Sindicalizado"),
                    .TipoJornada = Texto(NodoReceptor, "TipoJornada"),
                    .TipoRegimen = Texto(NodoReceptor, "TipoRegimen"),
                    .NumEmpleado = Texto(NodoReceptor, "NumEmpleado"),
                    .Departamento = Texto(NodoReceptor, "Departamento"),
                    .Puesto = Texto(NodoReceptor, "Puesto"),
                    .RiesgoPuesto = Texto(NodoReceptor, "RiesgoPuesto"),
                    .PeriodicidadPago = Texto(NodoReceptor, "PeriodicidadPago"),
                    .Banco = Texto(NodoReceptor, "Banco"),
                    .CuentaBancaria = Texto(NodoReceptor, "CuentaBancaria"),
                    .SalarioBaseCotApor = Importe(NodoReceptor, "SalarioBaseCotApor"),
                    .SalarioDiarioIntegrado = Importe(NodoReceptor, "SalarioDiarioIntegrado"),
                    .ClaveEntFed = Texto(NodoReceptor, "ClaveEntFed")}
            End If

            Dim NodoPercepciones As XmlElement = Hijo(Nodo, "Percepciones")
            If NodoPercepciones IsNot Nothing Then
                Nomina.Percepciones = New PercepcionesEntity With {
                    .TotalSueldos = Importe(NodoPercepciones, "TotalSueldos"),
                    .TotalGravado = Importe(NodoPercepciones, "TotalGravado"),
                    .TotalExento = Importe(NodoPercepciones, "TotalExento"),
                    .Percepciones = New List(Of PercepcionEntity)}
                ' Only direct Percepcion children are read, in document order; other children of
                ' Percepciones are not mapped.
                For Each NodoPercepcion As XmlElement In Hijos(NodoPercepciones, "Percepcion")
                    Nomina.Percepciones.Percepciones.Add(New PercepcionEntity With {
                        .TipoPercepcion = Texto(NodoPercepcion, "TipoPercepcion"),
                        .Clave = Texto(NodoPercepcion, "Clave"),
                        .Concepto = Texto(NodoPercepcion, "Concepto"),
                        .ImporteGravado = Importe(NodoPercepcion, "ImporteGravado"),
                        .ImporteExento = Importe(NodoPercepcion, "ImporteExento")})
                Next
            End If

            Dim NodoDeducciones As XmlElement = Hijo(Nodo, "Deducciones")
            If NodoDeducciones IsNot Nothing Then
                Nomina.Deducciones = New DeduccionesEntity With {
                    .TotalOtrasDeducciones = Importe(NodoDeducciones, "TotalOtrasDeducciones"),
                    .TotalImpuestosRetenidos = Importe(NodoDeducciones, "TotalImpuestosRetenidos"),
                    .Deducciones = New List(Of DeduccionEntity)}
                For Each NodoDeduccion As XmlElement In Hijos(NodoDeducciones, "Deduccion")
                    Nomina.Deducciones.Deducciones.Add(New DeduccionEntity With {
                        .TipoDeduccion = Texto(NodoDeduccion, "TipoDeduccion"),
                        .Clave = Texto(NodoDeduccion, "Clave"),
                        .Concepto = Texto(NodoDeduccion, "Concepto"),
                        .Importe = Importe(NodoDeduccion, "Importe")})
                Next
            End If

            Dim NodoOtrosPagos As XmlElement = Hijo(Nodo, "OtrosPagos")
            If NodoOtrosPagos IsNot Nothing Then
                ' The list is created only when the OtrosPagos node exists, so Nomina.OtrosPagos
                ' stays unset otherwise.
                Nomina.OtrosPagos = New List(Of OtroPagoEntity)
                For Each NodoOtroPago As XmlElement In Hijos(NodoOtrosPagos, "OtroPago")
                    Dim OtroPago As New OtroPagoEntity With {
                        .TipoOtroPago = Texto(NodoOtroPago, "TipoOtroPago"),
                        .Clave = Texto(NodoOtroPago, "Clave"),
                        .Concepto = Texto(NodoOtroPago, "Concepto"),
                        .Importe = Importe(NodoOtroPago, "Importe")}
                    ' SubsidioAlEmpleo is searched for under each OtroPago, not under the Nomina
                    ' root.
                    Dim NodoSubsidio As XmlElement = Hijo(NodoOtroPago, "SubsidioAlEmpleo")
                    If NodoSubsidio IsNot Nothing Then
                        OtroPago.SubsidioAlEmpleo = New SubsidioAlEmpleoEntity With {.SubsidioCausado = Importe(NodoSubsidio, "SubsidioCausado")}
                    End If
                    Nomina.OtrosPagos.Add(OtroPago)
                Next
            End If

            Dim NodoIncapacidades As XmlElement = Hijo(Nodo, "Incapacidades")
            If NodoIncapacidades IsNot Nothing Then
                Nomina.Incapacidades = New List(Of IncapacidadEntity)
                For Each NodoIncapacidad As XmlElement In Hijos(NodoIncapacidades, "Incapacidad")
                    Nomina.Incapacidades.Add(New IncapacidadEntity With {
                        .DiasIncapacidad = CInt(Importe(NodoIncapacidad, "DiasIncapacidad")),
                        .TipoIncapacidad = Texto(NodoIncapacidad, "TipoIncapacidad"),
                        .ImporteMonetario = Importe(NodoIncapacidad, "ImporteMonetario")})
                Next
            End If

            Return Nomina
        End Function

        ''' <summary>Primer hijo nomina12 con ese nombre; Nothing si no lo hay.</summary>
        Private Shared Function Hijo(ByVal Nodo As XmlElement, ByVal Nombre As String) As XmlElement
            ' The sequence from Hijos is lazy, so FirstOrDefault stops at the first match, and any
            ' later duplicates are ignored.
            Return Hijos(Nodo, Nombre).FirstOrDefault()
        End Function

        Private Shared Function Hijos(ByVal Nodo As XmlElement, ByVal Nombre As String) As IEnumerable(Of XmlElement)
            ' OfType drops text, comment and whitespace nodes. Only direct children are examined,
            ' never deeper descendants.
            Return Nodo.ChildNodes.OfType(Of XmlElement)().Where(Function(e) e.LocalName = Nombre AndAlso e.NamespaceURI = NamespaceNomina12)
        End Function

        ''' <summary>Valor del atributo; Nothing si el nodo no lo trae.</summary>
        Private Shared Function Texto(ByVal Nodo As XmlElement, ByVal Atributo As String) As String
            ' The HasAttribute check separates an absent attribute, which returns Nothing, from
            ' one written as an empty value, which returns that empty text.
            If Not Nodo.HasAttribute(Atributo) Then Return Nothing
            Return Nodo.GetAttribute(Atributo)
        End Function

        ''' <summary>Importe del atributo (punto decimal, como lo escribe el SAT); 0 si el nodo no lo trae.</summary>
        Private Shared Function Importe(ByVal Nodo As XmlElement, ByVal Atributo As String) As Decimal
            Dim Valor As String = Texto(Nodo, Atributo)
            ' Empty or whitespace values are treated as missing, so a returned 0 cannot tell "0"
            ' apart from an absent attribute.
            If String.IsNullOrWhiteSpace(Valor) Then Return 0D
            ' The invariant culture keeps "1234.56" meaning 1234.56 on machines whose locale uses
            ' a decimal comma. NumberStyles.Number also accepts a sign and thousands separators,
            ' so "1,234.56" gives 1234.56. Exponent forms such as "1.2E3" throw, and
            ' CreateNominaList wraps that error.
            Return Decimal.Parse(Valor.Trim, NumberStyles.Number, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Fecha del atributo (aaaa-mm-dd); Date.MinValue si el nodo no la trae.</summary>
        Private Shared Function Fecha(ByVal Nodo As XmlElement, ByVal Atributo As String) As Date
            Dim Valor As String = Texto(Nodo, Atributo)
            ' Date.MinValue is the marker for an absent date.
            If String.IsNullOrWhiteSpace(Valor) Then Return Date.MinValue
            ' The value must be exactly four-digit year, month and day joined by hyphens. A value
            ' with a time part, or with one-digit months or days, throws instead of being
            ' truncated.
            Return Date.ParseExact(Valor.Trim, "yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

    End Class
End Namespace
