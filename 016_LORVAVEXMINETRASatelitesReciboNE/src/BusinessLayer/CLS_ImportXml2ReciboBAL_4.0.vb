' Turns CFDI 4.0 payroll receipts into rows of a book dataset. FillRowInfo33_40 copies header
' values from a deserialized Cfd40.Comprobante and its NominaEntity into a DataRow the caller
' supplies. CreateNominaObject_40 deserializes a file and hands the comprobante to CLS_ReciboBAL
' to build the payroll entities. ReadXML works on the raw XML with XmlDocument instead: it builds
' one template row for the comprobante, then adds a copy of that template to HeaderTable for each
' perception, retirement, separation, deduction, other-payment and incapacity node, tagged by
' TipoMovimiento and filled from the node's attributes. The other-payment catalog is loaded into
' the shared DtOtrosPagos field the first time it is needed and reused after that.
Imports System.Data
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports CFDlibSerializer.Entities
Imports CFDLib.Entities.Complementos.Nomina12
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business

Namespace BusinessLayer
    Partial Public Class CLS_ImportXml2ReciboBAL

        'Aqui va lo de 4.0

        Private Function FillRowInfo33_40(Comprobante As Cfd40.Comprobante, Nomina As NominaEntity, Row As DataRow, IdBitacora As Integer) As DataRow

            ' The & operator treats a Nothing Serie or Folio as an empty string, so a receipt with
            ' no Serie gives just the folio here.
            Row("Series_Folios") = Comprobante.Serie & Comprobante.Folio
            Row("Serie") = Comprobante.Serie
            ' Sucursal is always set to the constant 1 and Pais to "MEXICO"; neither is read from
            ' the receipt.
            Row("Sucursal") = 1 'Nuevo
            Row("Moneda") = Comprobante.Moneda
            ' A TipoCambio of zero is read as "not given" and stored as DBNull. IIf evaluates both
            ' branches before it chooses one, which is harmless here because both are plain
            ' values.
            Row("TipodeCambio") = IIf(Comprobante.TipoCambio <> 0, Comprobante.TipoCambio, System.DBNull.Value)
            Row("NoControl") = System.DBNull.Value 'El elemento No existe
            Row("CondicionesDePago") = Comprobante.CondicionesDePago
            Row("RFC") = Comprobante.Receptor.Rfc
            Row("RazonSocial") = Comprobante.Receptor.Nombre
            Row("Pais") = "MEXICO" 'Nuevo

            'NUEVOS
            Row("Version") = Nomina.Version 'Version Nomina

            ' Payroll-level fields come from the Nomina 1.2 entity, not from the comprobante.
            Row("TipoNomina") = Nomina.TipoNomina
            Row("EmisorCurp") = Nomina.Emisor.Curp

            'NUEVOS PARA 3.3
            Row("Sindicalizado") = Nomina.Receptor.Sindicalizado
            ' Rel is declared As Object, so TipoRelacion and CfdiRelacionado below are late-bound.
            ' This file therefore needs Option Strict Off, and a misspelled member would only fail
            ' at run time.
            Row("ClaveEntFed") = Nomina.Receptor.ClaveEntFed

            'NUEVOS PARA 4.0
            Dim NoRelacionados As String = String.Empty
            ' For Each needs CfdiRelacionados to exist; if the expression gives Nothing, the loop
            ' raises NullReferenceException. An empty collection leaves UUID as the empty string.
            For Each Rel As Object In Comprobante?.CfdiRelacionados
                If Rel IsNot Nothing Then

                    ' TipoRelacion is overwritten on each pass, so when there are several relation
                    ' groups the last one's type is the one kept.
                    Row("TipoRelacion") = Rel.TipoRelacion
                    ' A comma is added only once something has already been collected. With two
                    ' groups, the first pass adds no comma and the second adds one, giving
                    ' "uuidA,uuidB".
                    NoRelacionados += IIf(NoRelacionados?.Length > 0, ",", "")
                    ' Only the first CfdiRelacionado of each group is taken, and it is indexed
                    ' directly, so a group with no entries raises an error here.
                    NoRelacionados += Rel?.CfdiRelacionado(0).UUID
                End If
            Next
            ' With no relations this stores an empty string, not DBNull.
            Row("UUID") = NoRelacionados

            Row("Email") = System.DBNull.Value 'El elemento No existe
            ' Val turns the subtotal into a Double. Its result does not feed into Total below.
            Row("Subtotal") = Val(Comprobante.SubTotal)
            Row("IVAImporte") = System.DBNull.Value 'El elemento No existe
            Row("IdBitacora") = IdBitacora
            Row("ErrorMessage") = "OK"
            ' The net total is recomputed from the payroll totals rather than taken from the
            ' comprobante. For example, perceptions 1000, other payments 50 and deductions 200
            ' give 850.
            Row("Total") = Nomina.TotalPercepciones + Nomina.TotalOtrosPagos - Nomina.TotalDeducciones
            ' Only the first concept's description is used, so the receipt must have at least one
            ' concept or indexing fails.
            Row("ConceptoPago") = Comprobante.Conceptos(0).Descripcion
            Row("RegistroPatronal") = Nomina.Emisor.RegistroPatronal
            Row("NumEmpleado") = Nomina.Receptor.NumEmpleado
            Row("CURP") = Nomina.Receptor.Curp
            Row("TipoRegimen") = Nomina.Receptor.TipoRegimen
            Row("NumSeguridadSocial") = Nomina.Receptor.NumSeguridadSocial
            Row("FechaPago") = Nomina.FechaPago
            Row("FechaInicialPago") = Nomina.FechaInicialPago
            Row("FechaFinalPago") = Nomina.FechaFinalPago
            Row("NumDiasPagados") = Nomina.NumDiasPagados
            Row("Departamento") = Nomina.Receptor.Departamento
            Row("Banco") = Nomina.Receptor.Banco
            Row("FechaInicioRelLaboral") = Nomina.Receptor.FechaInicioRelLaboral
            Row("Antiguedad") = Nomina.Receptor.Antigüedad
            Row("Puesto") = Nomina.Receptor.Puesto
            Row("TipoContrato") = Nomina.Receptor.TipoContrato
            Row("TipoJornada") = Nomina.Receptor.TipoJornada
            Row("PeriodicidadPago") = Nomina.Receptor.PeriodicidadPago
            Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd")
            Row("SalarioBaseCotApor") = Nomina.Receptor.SalarioBaseCotApor
            Row("RiesgoPuesto") = Nomina.Receptor.RiesgoPuesto
            Row("SalarioDiarioIntegrado") = Nomina.Receptor.SalarioDiarioIntegrado
            'Horas Extra
            Row("DiasHorasExtra") = "0"
            ' The overtime and incapacity columns default to "0" strings, so a header row with no
            ' such detail still carries numeric-looking values instead of DBNull.
            Row("HorasExtra") = "0"
            Row("ImportePagadoHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("TipoHorasExtra") = "0"
            'Incapacidad
            Row("DescuentoIncapacidad") = "0"
            ' These incapacity defaults are the values that the "I" detail rows in ReadXML
            ' overwrite.
            Row("DiasIncapacidad") = "0"
            Row("TipoIncapacidad") = "0"

            ' The same row that was passed in is returned after being filled in place; no new row
            ' is created.
            Return Row
        End Function

        ''' <summary>
        ''' A failure while reading or deserializing is raised to the caller with its original
        ''' message.
        ''' </summary>
        Private Function CreateNominaObject_40(FileName As String) As List(Of NominaEntity)
            ' This starts as Nothing, but it is never returned as Nothing because of a failure,
            ' since every failure leaves by the Throw below.
            Dim NominaObject As List(Of NominaEntity) = Nothing
            Try
                ' The list of NominaEntity objects is produced by
                ' CLS_ReciboBAL.CreateNomina12Object3_3_List. This method only deserializes the
                ' file and passes the result on.
                Dim BAL As New CLS_ReciboBAL
                Dim Comprobante As Cfd40.Comprobante
                ' The file path is read and parsed as a CFDI 4.0 comprobante. Reading or schema
                ' errors surface from here.
                Comprobante = CFDlibSerializer.Serializer.V40.DeserializeFromFile(FileName)
                ' A fresh, empty DataSet is passed on each call, so nothing is carried over from
                ' earlier files.
                Dim DsCfdi = New DataSet
                NominaObject = BAL.CreateNomina12Object3_3_List(DsCfdi, Comprobante)
            Catch ex As Exception
                ' The caller receives a plain System.Exception that holds only the message. The
                ' original exception type and stack trace are not attached, so callers can only
                ' catch Exception.
                Throw New Exception(ex.Message)
            End Try

            Return NominaObject
        End Function

        ''' <summary>
        ''' ReadXML does not use the deserializer. It walks the XML DOM by qualified element names
        ''' and writes one detail row per payroll movement into HeaderTable. m_BookDataSet is ByRef
        ''' because it is replaced with a new CLS_BookDataset once the Comprobante root is found. If
        ''' the root has another name, the caller's object is left as it was.
        ''' </summary>
        Public Sub ReadXML(PathName As String, ByRef m_BookDataSet As CLS_BookDataset)

            Dim domcfdi As New Xml.XmlDocument
            ' Load raises an exception on a missing file or malformed XML before any dataset is
            ' created.
            domcfdi.Load(PathName)

            'Extraer datos
            Dim node As Xml.XmlNode
            ' Only top-level nodes are checked, including the XML declaration. Since a document
            ' has one root element, at most one comprobante is processed per file.
            For Each node In domcfdi.ChildNodes
                ' Element names are compared with their prefix exactly as written. A file that
                ' binds the same namespace to a different prefix, or changes the case, matches
                ' nothing and produces no rows.
                If node.Name = "cfdi:Comprobante" Then
                    ' BookName comes from the class. The dataset is recreated here, so any rows
                    ' from an earlier call are discarded.
                    m_BookDataSet = New CLS_BookDataset(BookName, "1>2")
                    'Encabezado
                    Dim NewRow As DataRow
                    ' The header row serves only as a template. The code here never adds it to the
                    ' table itself; its ItemArray is copied into every detail row.
                    NewRow = FillRowInfo(node)

                    'Parte de las partidas
                    Dim ChildNode As Xml.XmlNode
                    ' Detail rows come only from cfdi:Complemento > nomina12:Nomina. Other
                    ' children of the comprobante are ignored.
                    For Each ChildNode In node.ChildNodes
                        If ChildNode.Name = "cfdi:Complemento" Then
                            'Parte del complemento en donde esta nomina
                            Dim SubChildNode As Xml.XmlNode
                            For Each SubChildNode In ChildNode.ChildNodes
                                ' Within the complement, only nomina12:Nomina is looked at, and
                                ' its children are then dispatched by name below.
                                If SubChildNode.Name = "nomina12:Nomina" Then
                                    Dim nominaNode As Xml.XmlNode
                                    For Each nominaNode In SubChildNode.ChildNodes
                                        ' Besides Percepcion rows, the children of Percepciones
                                        ' also include JubilacionPensionRetiro and
                                        ' SeparacionIndemnizacion, which are handled by the checks
                                        ' further down in this same loop.
                                        If nominaNode.Name = "nomina12:Percepciones" Then
                                            Dim percepcionNode As Xml.XmlNode
                                            For Each percepcionNode In nominaNode.ChildNodes
                                                If percepcionNode.Name = "nomina12:Percepcion" Then
                                                    'La detalla los items de percepcion
                                                    Dim newPercepcionRow As DataRow
                                                    ' NewRow only creates a row with the table's schema.
                                                    ' Copying ItemArray then fills every header column
                                                    ' before the movement-specific columns are written.
                                                    newPercepcionRow = m_BookDataSet.HeaderTable.NewRow()
                                                    newPercepcionRow.ItemArray = NewRow.ItemArray
                                                    ' TipoMovimiento marks the kind of detail row: "P"
                                                    ' for perceptions, "J" for retirement and
                                                    ' separation, "D" for deductions, "O" for other
                                                    ' payments and "I" for incapacities.
                                                    newPercepcionRow("TipoMovimiento") = "P"
                                                    Dim percepcionAtributo As Xml.XmlAttribute
                                                    For Each percepcionAtributo In percepcionNode.Attributes
                                                        ' Attribute names are lowercased, so attribute
                                                        ' matching ignores case, unlike the element-name
                                                        ' checks. Attributes not listed leave the header
                                                        ' value copied into that column.
                                                        Select Case percepcionAtributo.Name.ToLower
                                                            Case "tipopercepcion"
                                                                newPercepcionRow("TipoPercepcion_Deduccion") = percepcionAtributo.Value
                                                            Case "clave"
                                                                newPercepcionRow("Clave") = percepcionAtributo.Value
                                                            Case "concepto"
                                                                newPercepcionRow("Concepto") = percepcionAtributo.Value
                                                            Case "importegravado"
                                                                newPercepcionRow("ImporteGravado") = percepcionAtributo.Value
                                                            Case "importeexento"
                                                                newPercepcionRow("ImporteExento") = percepcionAtributo.Value
                                                        End Select

                                                        'Leer los nodos hijos de percepcion
                                                        If percepcionNode.HasChildNodes Then
                                                            Dim percepcionChildNode As Xml.XmlNode
                                                            ' Sub-elements of a perception are merged into the
                                                            ' same "P" row, so overtime and share data add
                                                            ' columns instead of creating separate rows.
                                                            For Each percepcionChildNode In percepcionNode.ChildNodes
                                                                ' If a perception has several HorasExtra children,
                                                                ' each one overwrites the same four columns, and the
                                                                ' last child's values remain.
                                                                If percepcionChildNode.Name = "nomina12:HorasExtra" Then
                                                                    Dim HorasExtraAtributo As Xml.XmlAttribute
                                                                    For Each HorasExtraAtributo In percepcionChildNode.Attributes
                                                                        Select Case HorasExtraAtributo.Name.ToLower
                                                                            Case "dias"
                                                                                newPercepcionRow("DiasHorasExtra") = HorasExtraAtributo.Value
                                                                            Case "tipohoras"
                                                                                newPercepcionRow("TipoHorasExtra") = HorasExtraAtributo.Value
                                                                            Case "horasextras"
                                                                                newPercepcionRow("HorasExtra") = HorasExtraAtributo.Value
                                                                            Case "importepagado"
                                                                                newPercepcionRow("ImportePagadoHorasExtra") = HorasExtraAtributo.Value
                                                                        End Select
                                                                    Next
                                                                End If

                                                                ' Only the market value and grant price of
                                                                ' AccionesOTitulos are kept.
                                                                If percepcionChildNode.Name = "nomina12:AccionesOTitulos" Then
                                                                    Dim AccionesOTitulosAtributo As Xml.XmlAttribute
                                                                    For Each AccionesOTitulosAtributo In percepcionChildNode.Attributes
                                                                        Select Case AccionesOTitulosAtributo.Name.ToLower
                                                                            Case "valormercado"
                                                                                newPercepcionRow("AccionValorMercado") = AccionesOTitulosAtributo.Value
                                                                            Case "precioalotorgarse"
                                                                                newPercepcionRow("AccionPrecioAlOtorgarse") = AccionesOTitulosAtributo.Value
                                                                        End Select
                                                                    Next
                                                                End If
                                                            Next

                                                        End If
                                                    Next
                                                    ' Each perception row is added only once its own
                                                    ' attributes and its children have been read.
                                                    m_BookDataSet.HeaderTable.Rows.Add(newPercepcionRow)
                                                End If
                                                'Nuevo,....
                                                If percepcionNode.Name = "nomina12:JubilacionPensionRetiro" Then
                                                    ' The single-element array makes the loop run
                                                    ' exactly once, over the retirement element itself.
                                                    Dim cctoNode As Xml.XmlNode
                                                    ' The element itself gets one "J" row, read from
                                                    ' its attributes.
                                                    For Each cctoNode In New Xml.XmlNode() {percepcionNode}
                                                        Dim newJubRow As DataRow
                                                        ' The retirement row starts from the header template
                                                        ' just like a perception row, so it also carries all
                                                        ' header values.
                                                        newJubRow = m_BookDataSet.HeaderTable.NewRow()
                                                        newJubRow.ItemArray = NewRow.ItemArray
                                                        newJubRow("TipoMovimiento") = "J"
                                                        Dim percepcionAtributo As Xml.XmlAttribute
                                                        For Each percepcionAtributo In cctoNode.Attributes
                                                            Select Case percepcionAtributo.Name.ToLower
                                                                Case "totalunaexhibicion"
                                                                    newJubRow("JubTotalPagado") = percepcionAtributo.Value
                                                                Case "totalparcialidad"
                                                                    newJubRow("JubTotalParcialidad") = percepcionAtributo.Value 'numero
                                                                Case "montodiario"
                                                                    newJubRow("JubMontoDiario") = percepcionAtributo.Value 'numero
                                                                Case "ingresoacumulable"
                                                                    newJubRow("JubIngresoAcumulable") = percepcionAtributo.Value 'numero
                                                                Case "ingresonoacumulable"
                                                                    newJubRow("JubIngresoNoAcumulable") = percepcionAtributo.Value 'numero
                                                            End Select
                                                        Next

                                                        ' Exactly one "J" row is added per
                                                        ' JubilacionPensionRetiro element.
                                                        m_BookDataSet.HeaderTable.Rows.Add(newJubRow)
                                                    Next
                                                End If
                                                'Nuevo,....
                                                If percepcionNode.Name = "nomina12:SeparacionIndemnizacion" Then
                                                    ' The same single-pass array pattern is used as for
                                                    ' retirement.
                                                    Dim cctoNode As Xml.XmlNode
                                                    ' As with retirement, the element itself gets one
                                                    ' row, read from its attributes.
                                                    For Each cctoNode In New Xml.XmlNode() {percepcionNode}
                                                        Dim newSepRow As DataRow
                                                        newSepRow = m_BookDataSet.HeaderTable.NewRow()
                                                        newSepRow.ItemArray = NewRow.ItemArray
                                                        ' The separation row is tagged "J" too, so the two
                                                        ' kinds can only be told apart by which Jub or Sep
                                                        ' columns are filled.
                                                        newSepRow("TipoMovimiento") = "J"
                                                        Dim percepcionAtributo As Xml.XmlAttribute
                                                        For Each percepcionAtributo In cctoNode.Attributes
                                                            Select Case percepcionAtributo.Name.ToLower
                                                                Case "totalpagado"
                                                                    newSepRow("SepTotalPagado") = percepcionAtributo.Value 'numero
                                                                ' The attribute name contains ñ; ToLower leaves it
                                                                ' unchanged, so it must match this literal exactly.
                                                                Case "numañosservicio"
                                                                    newSepRow("SepNumAniosServicio") = percepcionAtributo.Value 'numero
                                                                Case "ultimosueldomensord"
                                                                    newSepRow("SepUltimoSueldoMensOrd") = percepcionAtributo.Value 'numero
                                                                Case "ingresoacumulable"
                                                                    newSepRow("SepIngresoAcumulable") = percepcionAtributo.Value 'numero
                                                                Case "ingresonoacumulable"
                                                                    newSepRow("SepIngresoNoAcumulable") = percepcionAtributo.Value 'numero
                                                            End Select
                                                        Next

                                                        ' One row is added per SeparacionIndemnizacion
                                                        ' element.
                                                        m_BookDataSet.HeaderTable.Rows.Add(newSepRow)
                                                    Next
                                                End If
                                            Next
                                        End If

                                        ' Every child of Deducciones becomes a "D" row whatever
                                        ' its name. Attributes not listed in the Select are
                                        ' ignored.
                                        If nominaNode.Name = "nomina12:Deducciones" Then
                                            Dim deduccionNode As Xml.XmlNode
                                            For Each deduccionNode In nominaNode.ChildNodes
                                                'Clave, Concepto, ImporteExento
                                                Dim newDeduccionRow As DataRow
                                                newDeduccionRow = m_BookDataSet.HeaderTable.NewRow()
                                                newDeduccionRow.ItemArray = NewRow.ItemArray
                                                newDeduccionRow("TipoMovimiento") = "D"
                                                Dim deduccionAtributo As Xml.XmlAttribute
                                                For Each deduccionAtributo In deduccionNode.Attributes
                                                    Select Case deduccionAtributo.Name.ToLower
                                                        Case "tipodeduccion"
                                                            newDeduccionRow("TipoPercepcion_Deduccion") = deduccionAtributo.Value
                                                        Case "clave"
                                                            newDeduccionRow("Clave") = deduccionAtributo.Value
                                                        Case "concepto"
                                                            newDeduccionRow("Concepto") = deduccionAtributo.Value
                                                        Case "importe"
                                                            ' A deduction's Importe is stored in the
                                                            ' ImporteExento column, which the deduction rows
                                                            ' reuse for their amount.
                                                            newDeduccionRow("ImporteExento") = deduccionAtributo.Value
                                                    End Select
                                                Next
                                                m_BookDataSet.HeaderTable.Rows.Add(newDeduccionRow)
                                            Next
                                        End If

                                        If nominaNode.Name = "nomina12:OtrosPagos" Then
                                            ' The SAT other-payment catalog is fetched once per
                                            ' class instance and kept in DtOtrosPagos for later
                                            ' files.
                                            If DtOtrosPagos Is Nothing Then
                                                Dim bal As New CLS_SATTipoOtroPagoBAL
                                                DtOtrosPagos = bal.GetData()
                                            End If
                                            Dim deduccionNode As Xml.XmlNode
                                            ' Every child of OtrosPagos becomes an "O" row.
                                            For Each deduccionNode In nominaNode.ChildNodes
                                                'Clave, Concepto, ImporteExento
                                                Dim newDeduccionRow As DataRow
                                                newDeduccionRow = m_BookDataSet.HeaderTable.NewRow()
                                                newDeduccionRow.ItemArray = NewRow.ItemArray
                                                newDeduccionRow("TipoMovimiento") = "O"
                                                Dim deduccionAtributo As Xml.XmlAttribute
                                                For Each deduccionAtributo In deduccionNode.Attributes
                                                    Select Case deduccionAtributo.Name.ToLower
                                                        Case "tipootropago"
                                                            ' Single quotes in the key are doubled so that the
                                                            ' DataTable.Select expression stays valid.
                                                            Dim rowsFilter() As DataRow = DtOtrosPagos.Select(String.Format("Clave = '{0}'", deduccionAtributo.Value.Replace("'", "''")))
                                                            newDeduccionRow("TipoOtroPago") = deduccionAtributo.Value
                                                            ' Only the first catalog match is used. If the key
                                                            ' is not in the catalog, rowsFilter is empty and
                                                            ' indexing it raises IndexOutOfRangeException, which
                                                            ' ends ReadXML.
                                                            Dim oConcepto As String = rowsFilter(0)("Descripcion")
                                                            ' Descriptions longer than 100 characters after
                                                            ' trimming are cut down; a 130-character description
                                                            ' keeps its first 100. Shorter ones are stored as
                                                            ' they are, without being trimmed.
                                                            If oConcepto.Trim.Length > 100 Then
                                                                oConcepto = oConcepto.Trim.Substring(0, 100)
                                                            End If
                                                            newDeduccionRow("OtroPagoConcepto") = oConcepto
                                                            ' The same key is written to both TipoOtroPago and
                                                            ' OtroPagoClave.
                                                            newDeduccionRow("OtroPagoClave") = deduccionAtributo.Value
                                                        Case "importe"
                                                            newDeduccionRow("OtroPagoImporte") = deduccionAtributo.Value
                                                    End Select
                                                Next
                                                m_BookDataSet.HeaderTable.Rows.Add(newDeduccionRow)
                                            Next
                                        End If

                                        ' This is reached only for a nomina12:Incapacidades child
                                        ' of the Nomina element.
                                        If nominaNode.Name = "nomina12:Incapacidades" Then
                                            'Clave, Concepto, ImporteExento
                                            Dim deduccionNode As Xml.XmlNode
                                            ' The rows come from the children of
                                            ' Incapacidades: one "I" row for each child node,
                                            ' read from its attributes.
                                            For Each deduccionNode In nominaNode.ChildNodes
                                                Dim incNode As Xml.XmlNode
                                                ' The single-element array makes this inner loop run
                                                ' once for each Incapacidad child.
                                                For Each incNode In New Xml.XmlNode() {deduccionNode}
                                                    Dim newIncRow As DataRow
                                                    ' Incapacity rows start from the header template,
                                                    ' which already holds "0" in the incapacity columns,
                                                    ' so attributes that are absent leave those
                                                    ' defaults.
                                                    newIncRow = m_BookDataSet.HeaderTable.NewRow()
                                                    newIncRow.ItemArray = NewRow.ItemArray
                                                    newIncRow("TipoMovimiento") = "I"
                                                    Dim deduccionAtributo As Xml.XmlAttribute
                                                    For Each deduccionAtributo In incNode.Attributes
                                                        Select Case deduccionAtributo.Name.ToLower
                                                            Case "diasincapacidad"
                                                                newIncRow("DiasIncapacidad") = deduccionAtributo.Value
                                                            Case "tipoincapacidad"
                                                                newIncRow("TipoIncapacidad") = deduccionAtributo.Value
                                                            Case "importemonetario"
                                                                ' The monetary amount of the incapacity is stored in
                                                                ' DescuentoIncapacidad.
                                                                newIncRow("DescuentoIncapacidad") = deduccionAtributo.Value
                                                        End Select
                                                    Next
                                                    ' One "I" row is added per child of Incapacidades.
                                                    m_BookDataSet.HeaderTable.Rows.Add(newIncRow)
                                                Next
                                            Next
                                        End If
                                    Next
                                End If

                            Next
                        End If
                    Next
                    ' Update is called once, after every detail row of the comprobante has been
                    ' added to HeaderTable.
                    m_BookDataSet.Update()
                End If
            Next
        End Sub

    End Class

End Namespace
