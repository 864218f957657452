' Turns one payroll CFDI Comprobante node into a single header row for the book dataset.
' FillRowInfo first writes fixed defaults for series, branch, currency, payment method and
' concept. It then walks the Comprobante's direct children and copies selected attributes from the
' issuer, receiver, concepts and nomina12 complement nodes into named columns. Element names are
' compared exactly, prefix included, while attribute names are lower-cased before matching. The
' row is only created from the header table, never added to it, so the caller decides what happens
' to it.
Imports System.Runtime.CompilerServices
Imports LORVAVEX.MINETRA.ChecksumLib
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.Procnasa.ContainerLayer
Imports System.IO.Compression
Imports LORVAVEX.MINETRA.Procnasa.BusinessLayer
Imports System.Xml

Namespace BusinessLayer
    Partial Public Class CLS_ImportXml2ReciboBAL

        ''' <summary>
        ''' Reads only the node passed in and BookName, and returns a fresh detached row. When a
        ''' node appears more than once, each later occurrence overwrites the columns set by an
        ''' earlier one.
        ''' </summary>
        Private Function FillRowInfo(Comprobante As Xml.XmlNode) As DataRow
            ' NewRow gives a row with the header table's schema but does not add it to any table.
            ' A new CLS_BookDataset is built on every call just to get that schema.
            Dim Row As DataRow = New CLS_BookDataset(BookName, "1>2").HeaderTable.NewRow
            ' The folio is prefixed with the fixed series, so Folio "125" becomes "NOM125". A
            ' missing Folio or Total attribute makes the indexer return Nothing, and reading
            ' .Value on it throws.
            Row("Series_Folios") = "NOM" + Comprobante.Attributes("Folio").Value
            Row("Serie") = "NOM"
            Row("Sucursal") = 1
            Row("Moneda") = "MXN"
            Row("TipodeCambio") = 1
            Row("NoControl") = System.DBNull.Value
            Row("MetodoPago") = "PUE"
            Row("ConceptoPago") = "PAGO DE NOMINA"
            Row("FormaPago") = "99"
            Row("IdOperation") = ""
            Row("Total") = Comprobante.Attributes("Total").Value

            ' VAT is forced to zero and no tax node is read below, so the total is taken as is
            ' from the Comprobante.
            Row("IVAImporte") = 0
            ' Only direct children are matched by name. Unknown elements are skipped without
            ' error, and nodes deeper than the nomina12 Receptor's children are never visited.
            For Each Nodo As Xml.XmlNode In Comprobante.ChildNodes
                If Nodo.Name = "cfdi:Emisor" Then
                    If Nodo.Attributes.Count > 0 Then
                        For Each ATR As Xml.XmlAttribute In Nodo.Attributes
                            ' Lower-casing the attribute name makes the match case-insensitive.
                            ' Case Else leaves every other attribute unread.
                            Select Case ATR.Name.ToLower
                                Case "rfc"
                                    ' The issuer RFC is stored with spaces removed, but it shares
                                    ' the RFC column with the receiver branch below.
                                    Row("RFC") = ATR.Value.ToString().Replace(" ", "")
                                Case Else
                            End Select
                        Next
                    End If
                ElseIf Nodo.Name = "cfdi:Receptor" Then
                    If Nodo.Attributes.Count > 0 Then
                        For Each ATR As Xml.XmlAttribute In Nodo.Attributes
                            Select Case ATR.Name.ToLower
                                Case "rfc"
                                    ' This writes to the same RFC column as the issuer branch,
                                    ' without removing spaces. Whichever of the two elements comes
                                    ' later in document order decides the final value, so with
                                    ' Emisor before Receptor the receiver's RFC is kept.
                                    Row("RFC") = ATR.Value
                                Case "nombre"
                                    Row("RazonSocial") = ATR.Value
                                Case "domiciliofiscalreceptor"
                                    Row("CodigoPostal") = ATR.Value
                                Case Else
                            End Select
                        Next
                    End If
                    ' The country is set here even when the receiver has no attributes, and set
                    ' again in the concepts branch.
                    Row("Pais") = "MEX"
                ElseIf Nodo.Name = "cfdi:Conceptos" Then
                    If Nodo.HasChildNodes Then
                        For Each ChildNode As Xml.XmlNode In Nodo.ChildNodes
                            ' Every concept's Importe is written to Subtotal in turn, so only the
                            ' last one survives. For example, concepts of 100 and 50 leave
                            ' Subtotal as "50", not 150.
                            If ChildNode.Attributes.Count > 0 Then
                                For Each ATR As Xml.XmlAttribute In ChildNode.Attributes
                                    Select Case ATR.Name.ToLower
                                        Case "importe"
                                            Row("Subtotal") = ATR.Value
                                    End Select
                                Next
                            End If
                        Next
                    End If
                    Row("Pais") = "MEX"
                ElseIf Nodo.Name = "cfdi:Complemento" Then
                    If Nodo.HasChildNodes Then
                        For Each ChildNode As Xml.XmlNode In Nodo.ChildNodes
                            ' Only the nomina12:Nomina child of the complement is read. Other
                            ' complements, such as a timbre node, are passed over.
                            If ChildNode.Name = "nomina12:Nomina" Then
                                If ChildNode.Attributes.Count > 0 Then
                                    For Each ATR As Xml.XmlAttribute In ChildNode.Attributes
                                        Select Case ATR.Name.ToLower
                                            Case "version"
                                                Row("Version") = ATR.Value
                                            Case "tiponomina"
                                                Row("TipoNomina") = ATR.Value
                                            Case "numdiaspagados"
                                                Row("NumDiasPagados") = ATR.Value
                                            Case "fechapago"
                                                Row("FechaPago") = ATR.Value
                                            Case "fechainicialpago"
                                                Row("FechaInicialPago") = ATR.Value
                                            Case "fechafinalpago"
                                                Row("FechaFinalPago") = ATR.Value
                                            Case Else
                                        End Select
                                    Next
                                End If
                                If ChildNode.HasChildNodes Then
                                    For Each GrandChildNode As Xml.XmlNode In ChildNode.ChildNodes
                                        ' The payroll issuer only supplies RegistroPatronal. Its
                                        ' RFC never touches the RFC column set earlier.
                                        If GrandChildNode.Name = "nomina12:Emisor" Then
                                            If GrandChildNode.Attributes.Count > 0 Then
                                                For Each ATR As Xml.XmlAttribute In GrandChildNode.Attributes
                                                    If ATR.Name.ToLower.Equals("registropatronal") Then
                                                        Row("RegistroPatronal") = ATR.Value
                                                    End If
                                                Next
                                            End If
                                        ElseIf GrandChildNode.Name = "nomina12:Receptor" Then
                                            If GrandChildNode.Attributes.Count > 0 Then
                                                ' The default "No" is written before the loop, so it
                                                ' remains only when Sindicalizado is absent. If the
                                                ' receiver element has no attributes, the column is
                                                ' left untouched.
                                                Row("Sindicalizado") = "No"
                                                For Each ATR As Xml.XmlAttribute In GrandChildNode.Attributes
                                                    Select Case ATR.Name.ToLower()
                                                        Case "curp"
                                                            Row("CURP") = ATR.Value
                                                        Case "numseguridadsocial"
                                                            Row("NumSeguridadSocial") = ATR.Value
                                                        Case "fechainiciorellaboral"
                                                            Row("FechaInicioRelLaboral") = ATR.Value
                                                        ' The case label keeps the diaeresis because
                                                        ' attribute names are matched against their
                                                        ' lower-cased form. A plain "antiguedad" attribute
                                                        ' would not match and falls to Case Else.
                                                        Case "antigüedad"
                                                            Row("Antiguedad") = ATR.Value
                                                        Case "tipocontrato"
                                                            Row("TipoContrato") = ATR.Value
                                                        Case "sindicalizado"
                                                            Row("Sindicalizado") = ATR.Value
                                                        Case "tipojornada"
                                                            Row("TipoJornada") = ATR.Value
                                                        Case "tiporegimen"
                                                            Row("TipoRegimen") = ATR.Value
                                                        Case "numempleado"
                                                            Row("NumEmpleado") = ATR.Value
                                                        Case "departamento"
                                                            Row("Departamento") = ATR.Value
                                                        Case "puesto"
                                                            Row("Puesto") = ATR.Value
                                                        Case "riesgopuesto"
                                                            Row("RiesgoPuesto") = ATR.Value
                                                        Case "periodicidadpago"
                                                            Row("PeriodicidadPago") = ATR.Value
                                                        Case "banco"
                                                            Row("Banco") = ATR.Value
                                                        Case "cuentabancaria"
                                                            Row("CuentaBancaria") = ATR.Value
                                                        Case "salariobasecotapor"
                                                            Row("SalarioBaseCotApor") = ATR.Value
                                                        Case "salariodiariointegrado"
                                                            Row("SalarioDiarioIntegrado") = ATR.Value
                                                        Case "claveentfed"
                                                            Row("ClaveEntFed") = ATR.Value
                                                        Case Else
                                                    End Select
                                                Next
                                            End If
                                            ' The SubContratacion children are read even when the
                                            ' payroll receiver has no attributes of its own.
                                            If GrandChildNode.HasChildNodes Then
                                                For Each GrandestChildNode As Xml.XmlNode In GrandChildNode.ChildNodes
                                                    ' When there are several SubContratacion elements,
                                                    ' each one overwrites the same two columns, so only
                                                    ' the last element's RfcLabora and PorcentajeTiempo
                                                    ' remain.
                                                    If GrandestChildNode.Name = "nomina12:SubContratacion" AndAlso GrandestChildNode.Attributes.Count > 0 Then
                                                        For Each ATR As Xml.XmlAttribute In GrandestChildNode.Attributes
                                                            Select Case ATR.Name.ToLower()
                                                                Case "rfclabora"
                                                                    Row("SubRFCLabora") = ATR.Value
                                                                Case "porcentajetiempo"
                                                                    Row("SubPorcentajeTiempo") = ATR.Value
                                                            End Select
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            ' The row is still detached from HeaderTable. Columns whose source node or attribute
            ' was absent keep whatever default the table schema gives them.
            Return Row
        End Function


    End Class
End Namespace
