' Turns payroll-receipt rows into invoice data for the Facturak library: it pads or trims codes,
' normalizes yes/no text, collects distinct payroll keys, and maps one DataRow to a Facturak
' operation. GetRFCs passes its table to the data-layer object m_ReciboDAL, while the other
' methods work only on their arguments. GetOperationInfo reads named columns from the row. It
' resolves the series and the branch through Facturak business objects, falling back to defaults
' when lookups fail, and adds a single concept line carrying the row's amounts.
Namespace BusinessLayer

    Partial Public Class CLS_ReciboBAL

        ''' <summary>
        ''' Forces the string to exactly NumeroDeCaracteres characters by left-padding with "0" or
        ''' keeping the rightmost characters. For example, ("123", 5) gives "00123" and ("123456",
        ''' 4) gives "3456". A null or empty input, or a count of zero or less, comes back
        ''' unchanged.
        ''' </summary>
        Public Function AjustaCaracteres(ByVal Cadena As String, ByVal NumeroDeCaracteres As Integer) As String
            Dim tr As String = Cadena

            If (String.IsNullOrEmpty(Cadena) = False) Then
                If (NumeroDeCaracteres > 0) Then
                    If (Cadena.Length < NumeroDeCaracteres) Then
                        tr = New String("0"c, NumeroDeCaracteres - Cadena.Length) & Cadena
                    Else
                        ' When the length already equals the count, Substring(0) returns the whole
                        ' string.
                        tr = Cadena.Substring(Cadena.Length - NumeroDeCaracteres)
                    End If
                End If
            End If
            Return tr
        End Function

        ''' <summary>
        ''' Maps the listed spellings of yes to "Sí" and of no to "No". Any other value, including
        ''' null or empty, is returned unchanged.
        ''' </summary>
        Public Function AjustaSiNo(ByVal Cadena As String) As String
            Dim tr As String = Cadena
            If (String.IsNullOrEmpty(Cadena) = False) Then
                'buscamos la palabra
                Select Case Cadena
                    Case "Si", "SI", "SÍ", "si", "sí", "Sí"
                        tr = "Sí"
                    Case "No", "NO", "no"
                        tr = "No"
                End Select
            End If

            Return tr
        End Function

        ''' <summary>
        ''' The result comes entirely from the data layer; no filtering is done here.
        ''' </summary>
        Public Function GetRFCs(ByVal dt As DataTable) As String()
            Return Me.m_ReciboDAL.GetRFCs(dt)
        End Function

        ''' <summary>
        ''' Returns distinct trimmed ClaveNomina values in first-seen row order. A null table or a
        ''' table with no rows gives an empty array. A DBNull key becomes an empty string through
        ''' ToString.
        ''' </summary>
        Public Function GetClaveNomina(ByVal dt As DataTable) As String()
            Dim tr As New List(Of String)
            If (dt IsNot Nothing) Then
                If (dt.Rows.Count > 0) Then
                    For Each Row As DataRow In dt.Rows
                        If (tr.Contains(Row.Item("ClaveNomina").ToString.Trim()) = False) Then tr.Add(Row.Item("ClaveNomina").ToString.Trim)
                    Next
                End If
            End If

            Return tr.ToArray
        End Function

        ''' <summary>
        ''' Builds one operation from a single row; the row must contain every column named below.
        ''' </summary>
        Public Function GetOperationInfo(ByVal Row As DataRow) As Facturak.CLS_OperacionInfo
            Dim tr As New Facturak.CLS_OperacionInfo()

            With tr
                ' Uses today's date, but never a date before 1 January 2014, in case the system
                ' clock is set earlier.
                .FechaFactura = IIf(Now.Year < 2014, New Date(2014, 1, 1), Now.Date)
                .FormaPago = "En una sola exhibición"
                .CondicionesPago = ""
                .MetodoPago = "NA"
                .NumeroControl = IIf(IsDBNull(Row.Item("NoControl")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("NoControl")) = False, Row.Item("NoControl"), String.Empty)
                .MotivoDescuento = ""
                .Moneda = "MXN"
                .Paridad = 1
                .NumeroOrden = "0"
                .NumeroRemision = "0"
                .ExportacionSAT = "01"

                ' Series resolution: a non-blank Serie column is looked up first. If that finds
                ' nothing, or the column is blank, the first ReciboNET series is used. Any
                ' exception in this block leaves FolioSerie unset and processing continues.
                Try
                    Dim Serie As Facturak.CLS_SerieInfo = Nothing
                    Dim SerieBAL As New Facturak.BusinessLayer.CLS_SerieBAL()
                    Dim TipoComprobanteBAL As Facturak.CLS_TipoComprobanteBAL = Nothing

                    'primero buscamos si la hay en la tabla, si la hay la obtenemos de ahí
                    If (IsDBNull(Row.Item("Serie")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Serie")) = False) Then
                        Serie = SerieBAL.GetSeriesBySerie(CStr(Row.Item("Serie")))
                        If (Serie Is Nothing) Then
                            Serie = SerieBAL.GetSeriesReciboNET()(0)
                        End If
                    ElseIf (Serie Is Nothing) Then
                        Serie = SerieBAL.GetSeriesReciboNET()(0)
                    End If

                    TipoComprobanteBAL = New Facturak.CLS_TipoComprobanteBAL()
                    Dim TipoComprobante As New Facturak.CLS_TipoComprobanteInfo()

                    ' A resolved series whose comprobante type description is not "RECIBOS DE
                    ' NOMINA" is replaced by the first ReciboNET series, and that replacement is
                    ' not checked again.
                    TipoComprobante = TipoComprobanteBAL.GetTipoComprobante(Serie.OperationType)
                    If (TipoComprobante.Descripcion <> "RECIBOS DE NOMINA") Then
                        Serie = SerieBAL.GetSeriesReciboNET()(0)
                    End If

                    .FolioSerie = Serie.Serie
                Catch ex As Exception

                End Try

                Dim TipoBAL As New Facturak.CLS_TipoComprobanteBAL()
                ' The type is fetched by clave "R", and its Descripcion is then overwritten with
                ' "R".
                .TipoComprobante = TipoBAL.GetTipoComprobanteByClave("R")
                .TipoComprobante.Descripcion = "R"

                Dim Domicilio As New Facturak.CLS_DomicilioInfo()

                With Domicilio
                    ' Each address field falls back to an empty string when its column is DBNull
                    ' or whitespace.
                    .Calle = IIf(IsDBNull(Row.Item("Calle")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Calle")) = False, Row.Item("Calle"), "")
                    .CodigoPostal = IIf(IsDBNull(Row.Item("CodigoPostal")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("CodigoPostal")) = False, Row.Item("CodigoPostal"), "")
                    .Colonia = IIf(IsDBNull(Row.Item("Colonia")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Colonia")) = False, Row.Item("Colonia"), "")
                    .Estado = IIf(IsDBNull(Row.Item("Estado")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Estado")) = False, Row.Item("Estado"), "")
                    .Localidad = IIf(IsDBNull(Row.Item("Localidad")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Localidad")) = False, Row.Item("Localidad"), "")
                    .Municipio = IIf(IsDBNull(Row.Item("Municipio")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Municipio")) = False, Row.Item("Municipio"), "")
                    .noExterior = IIf(IsDBNull(Row.Item("NoExterior")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("NoExterior")) = False, Row.Item("NoExterior"), "")
                    .noInterior = IIf(IsDBNull(Row.Item("NoInterior")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("NoInterior")) = False, Row.Item("NoInterior"), "")
                    .Referencia = IIf(IsDBNull(Row.Item("Referencia")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Referencia")) = False, Row.Item("Referencia"), "")
                    .Pais = IIf(IsDBNull(Row.Item("Pais")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Pais")) = False, Row.Item("Pais"), "")
                End With

                Dim Cliente As New Facturak.CLS_ClienteInfo()
                Cliente.DomicilioFical = Domicilio

                With Cliente
                    .Email = IIf(IsDBNull(Row.Item("Email")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Email")) = False, Row.Item("Email"), "")
                    .RazonSocial = IIf(IsDBNull(Row.Item("RazonSocial")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("RazonSocial")) = False, Row.Item("RazonSocial"), "")
                    .Rfc = IIf(IsDBNull(Row.Item("RFC")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("RFC")) = False, Row.Item("RFC").ToString, "")
                    ' The receptor regime and CFDI use are fixed codes, the same for every row.
                    .RegimenFiscalReceptor = "605"
                    .UsoCFDI = "CN01"
                End With

                .Receptor = Cliente

                Dim Sucursal As New Facturak.BusinessLayer.CLS_SucursalBAL()
                Dim SucursalInfo As Facturak.CLS_SurcursalInfo = Nothing

                ' A non-numeric Sucursal value or a failing lookup is swallowed here, so the
                ' fallback below applies.
                Try
                    If (IsDBNull(Row.Item("Sucursal")) = False AndAlso String.IsNullOrEmpty(Row.Item("Sucursal")) = False AndAlso CInt(Row.Item("Sucursal")) > 0) Then
                        SucursalInfo = Sucursal.GetSucursal(CInt(Row.Item("Sucursal")))
                    End If
                Catch ex As Exception

                End Try

                ' Branch 1 is the default. Sucursal and ExpedidoEn then share this same object.
                If (SucursalInfo Is Nothing) Then SucursalInfo = Sucursal.GetSucursal(1)

                .Sucursal = SucursalInfo
                .ExpedidoEn = SucursalInfo

                ' If() is typed Decimal here, so Nothing becomes 0D. A missing Subtotal or Total
                ' therefore yields 0, the same as the explicit 0D used for TotalIva.
                .Subtotal = If(IsDBNull(Row.Item("Subtotal")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Subtotal")) = False, CDec(Row.Item("Subtotal")), Nothing)
                .DescuentoImporte = CDec("0")
                .TasaIva = CDec("0")
                .TotalIva = If(IsDBNull(Row.Item("IVAimporte")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("IVAimporte")) = False, CDec(Row.Item("IVAimporte")), 0D)
                .TotalImporte = If(IsDBNull(Row.Item("Total")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Total")) = False, CDec(Row.Item("Total")), Nothing)

                ' Related-CFDI data is set only when both TipoRelacion and UUID are present; if
                ' either is DBNull, both stay unset.
                If (IsDBNull(Row.Item("TipoRelacion")) = False AndAlso IsDBNull(Row.Item("UUID")) = False) Then
                    .TipoRelacionCFDIRelacionado = CStr(Row.Item("TipoRelacion"))
                    .UUIDCFDIRelacionado = CStr(Row.Item("UUID"))
                End If
                'conceptos
                Dim OperationDetail As New Facturak.CLS_OperacionDetalleInfo()

                ' Single concept line with quantity 1. ValorUnitario takes the row's Subtotal and
                ' Importe takes its Total, so the line reflects the header amounts. Because these
                ' use IIf, a missing value is stored as Nothing rather than 0.
                With OperationDetail
                    .Cantidad = 1
                    .Unidades = "SERVICIO"
                    .Identificacion = IIf(IsDBNull(Row.Item("NoControl")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("NoControl")) = False, Row.Item("NoControl"), Nothing)
                    ' An absent or blank ConceptoPago falls back to "Pago Nomina".
                    .Descripcion = IIf(IsDBNull(Row.Item("ConceptoPago")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("ConceptoPago")) = False, Row.Item("ConceptoPago"), "Pago Nomina")
                    .ValorUnitario = IIf(IsDBNull(Row.Item("Subtotal")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Subtotal")) = False, Row.Item("Subtotal"), Nothing)
                    .Importe = IIf(IsDBNull(Row.Item("Total")) = False AndAlso String.IsNullOrWhiteSpace(Row.Item("Total")) = False, Row.Item("Total"), Nothing)
                    .ObjetoImp = "01"
                    .ClaveProdServ = "84111505"
                    .ClaveUnidad = "ACT"
                End With

                ' This is the only detail line the method adds to the operation.
                .Detalle.Add(OperationDetail)
            End With

            Return tr
        End Function
    End Class

End Namespace
