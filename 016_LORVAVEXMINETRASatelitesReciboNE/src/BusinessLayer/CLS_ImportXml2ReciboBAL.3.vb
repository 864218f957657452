' Turns a parsed CFDI 3.3 payroll voucher and its payroll data into rows of an "eRecibos" book
' dataset, then writes an import log record and pushes the rows with the dataset's Update.
' CreateRecibosBookDataSet drives the flow. It fetches one log id, builds the voucher info through
' CreateComprobante33, and for each movement asks FillRowInfo33 to fill a fresh row with the
' header columns shared by that voucher. It then sets the columns that belong to that movement.
' FillRowInfo fills the same header columns from a 3.2 voucher, and also fills the receiver
' address.
Imports CFDlibSerializer
Imports CFDLib.Entities.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports Procnasa

Namespace BusinessLayer
Partial Public Class CLS_ImportXml2ReciboBAL

#Region "Properties of Class"

#End Region

#Region "Store Data"

    ''' <summary>
    ''' Makes one row per deduction, perception, overtime entry and disability entry, so a voucher
    ''' with 2 deductions and 3 perceptions gives 5 rows. All of them carry the same log id and
    ''' voucher ids.
    ''' </summary>
    Private Sub CreateRecibosBookDataSet(ByVal Comprobante As cfdv3_3.Comprobante, ByVal Nomina As NominaEntity, ByVal FilePath As String)
        Try
            Dim DSM As New CLS_BookDataset("eRecibos", "1>2")
            Dim BitacoraImportacion As New EntityLayer.CLS_BitacoraInfo
            Dim BitacoraImportacionBal As New CLS_BitacoraBAL
            ' The id is read once, before any row is built, so every row of this voucher points to
            ' the single log record saved further down.
            Dim IdBitacora As Integer = (New CLS_BitacoraBAL).GetNextIdBitacora
            ' Runs before the loops, and runs even when the voucher later yields no rows; its
            ' ComprobanteBookId and Id are copied onto every row.
            Dim InfoComprobante As Facturak.CLS_ComprobanteInfo = CreateComprobante33(Comprobante, FilePath)
            ' The wrapper object is checked before its list, so a payroll with no deductions node
            ' skips this block.
            If Nomina.DeduccionesEntity IsNot Nothing AndAlso Nomina.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                For Each Deduccion As CFDLib.Entities.DeduccionEntity In Nomina.DeduccionesEntity.DeduccionEntity
                    Dim DR_Deduccion As DataRow = DSM.HeaderTable.NewRow
                    ' FillRowInfo33 writes the shared header columns and "0" defaults into a fresh
                    ' row from the header table. The lines after it overwrite only the columns
                    ' this movement uses. The row is not part of the table until Rows.Add.
                    DR_Deduccion = FillRowInfo33(Comprobante, Nomina, DSM.HeaderTable.NewRow, IdBitacora)
                    DR_Deduccion("TipoMovimiento") = "D"
                    ' Deductions and perceptions share the TipoPercepcion_Deduccion column;
                    ' TipoMovimiento says which one the value belongs to.
                    DR_Deduccion("TipoPercepcion_Deduccion") = Deduccion.TipoDeduccion
                    DR_Deduccion("Concepto") = Deduccion.Concepto
                    DR_Deduccion("Clave") = Deduccion.Clave
                    DR_Deduccion("ImporteExento") = Deduccion.ImporteExento
                    DR_Deduccion("ImporteGravado") = Deduccion.ImporteGravado
                    DR_Deduccion("ComprobanteBookId") = InfoComprobante.ComprobanteBookId
                    DR_Deduccion("ComprobanteId") = InfoComprobante.Id
                    ' Procesado is a member of this class, not a local, so every row built in one
                    ' call gets the same value.
                    DR_Deduccion("Procesado") = Procesado
                    DSM.HeaderTable.Rows.Add(DR_Deduccion)
                Next
            End If
            ' Same pattern as deductions; the list property is spelled PersepcionEntity on the
            ' entity.
            If Nomina.PercepcionesEntity IsNot Nothing AndAlso Nomina.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                For Each Persepcion As CFDLib.Entities.PercepcionEntity In Nomina.PercepcionesEntity.PersepcionEntity
                    Dim DR_Persepcion As DataRow = DSM.HeaderTable.NewRow
                    DR_Persepcion = FillRowInfo33(Comprobante, Nomina, DSM.HeaderTable.NewRow, IdBitacora)
                    DR_Persepcion("TipoMovimiento") = "P"
                    DR_Persepcion("TipoPercepcion_Deduccion") = Persepcion.TipoPercepcion
                    DR_Persepcion("Concepto") = Persepcion.Concepto
                    DR_Persepcion("Clave") = Persepcion.Clave
                    DR_Persepcion("ImporteExento") = Persepcion.ImporteExento
                    DR_Persepcion("ImporteGravado") = Persepcion.ImporteGravado
                    DR_Persepcion("ComprobanteBookId") = InfoComprobante.ComprobanteBookId
                    DR_Persepcion("ComprobanteId") = InfoComprobante.Id
                    DR_Persepcion("Procesado") = Procesado
                    DSM.HeaderTable.Rows.Add(DR_Persepcion)
                Next
            End If
            ' Here HorasExtraEntity is itself the collection, unlike deductions and perceptions,
            ' which sit inside a wrapper object.
            If Nomina.HorasExtraEntity IsNot Nothing AndAlso Nomina.HorasExtraEntity.Count > 0 Then
                For Each HE As CFDLib.Entities.HoraExtraEntity In Nomina.HorasExtraEntity
                    Dim DR_HE As DataRow = DSM.HeaderTable.NewRow
                    DR_HE = FillRowInfo33(Comprobante, Nomina, DSM.HeaderTable.NewRow, IdBitacora)
                    DR_HE("TipoMovimiento") = "H"
                    ' Replaces the "0" defaults from FillRowInfo33 for overtime columns only; the
                    ' deduction and perception columns stay unset on these rows.
                    DR_HE("DiasHorasExtra") = HE.Dias
                    DR_HE("HorasExtra") = HE.HorasExtra
                    DR_HE("ImportePagadoHorasExtra") = HE.ImportePagado
                    DR_HE("TipoHorasExtra") = HE.TipoHoras
                    DR_HE("ComprobanteBookId") = InfoComprobante.ComprobanteBookId
                    DR_HE("ComprobanteId") = InfoComprobante.Id
                    DR_HE("Procesado") = Procesado
                    DSM.HeaderTable.Rows.Add(DR_HE)
                Next
            End If
            If Nomina.IncapacidadEntity IsNot Nothing AndAlso Nomina.IncapacidadEntity.Count > 0 Then
                For Each Incapacidad As CFDLib.Entities.IncapacidadEntity In Nomina.IncapacidadEntity
                    Dim DR_I As DataRow = DSM.HeaderTable.NewRow
                    DR_I = FillRowInfo33(Comprobante, Nomina, DSM.HeaderTable.NewRow, IdBitacora)
                    DR_I("TipoMovimiento") = "I"
                    ' Replaces the "0" disability defaults set by FillRowInfo33.
                    DR_I("DescuentoIncapacidad") = Incapacidad.Descuento
                    DR_I("DiasIncapacidad") = Incapacidad.DiasIncapacidad
                    DR_I("TipoIncapacidad") = Incapacidad.TipoIncapacidad
                    DR_I("ComprobanteBookId") = InfoComprobante.ComprobanteBookId
                    DR_I("ComprobanteId") = InfoComprobante.Id
                    DR_I("Procesado") = Procesado
                    DSM.HeaderTable.Rows.Add(DR_I)
                Next
            End If
            ' DSM is always created above, so only the row count decides this. A voucher with no
            ' movements writes neither a log record nor dataset rows.
            If DSM IsNot Nothing AndAlso DSM.HeaderTable.Rows.Count > 0 Then
                Dim ReciboBAL As New CLS_ReciboBAL
                With BitacoraImportacion
                    .Completo = False
                    .Descripcion = "Importado"
                    .FechaGeneracion = Now.Date
                    .FechaImportacion = Now.Date
                    .HasError = False
                    ' Keeps only the part after the last backslash. For example "C:\in\recibo.xml"
                    ' becomes "Importado-recibo.xml" followed by two spaces.
                    .NombreArchivo = "Importado-" & FilePath.Split("\"c).Last + "  "
                    ' Both recibo counts come from the length of the array GetRFCs returns for the
                    ' same table, so the two fields always hold equal values.
                    .NumRecibos = ReciboBAL.GetRFCs(DSM.HeaderTable).Length
                    .NumRecinosGenerados = ReciboBAL.GetRFCs(DSM.HeaderTable).Length
                    ' Counts movement rows, not recibos; the 5-row example above stores 5 here.
                    .NumRegistros = DSM.HeaderTable.Rows.Count
                    .Completo = True
                End With
                'GUARDA EN BITACORA
                'GUARDAR TABLAS DINAMICAS
                BitacoraImportacionBal.Save(BitacoraImportacion)
                ' Save has already returned when Update runs, so an exception from Update comes
                ' after the log record was handed to its BAL.
                DSM.Update()
            End If
        Catch ex As Exception
            ' Only the message survives; the new Exception has neither the original exception type
            ' nor its stack trace.
            Throw New Exception(ex.Message)
        End Try
    End Sub

#End Region

#Region "EXTRAS"

    ''' <summary>
    ''' Header fill for a 3.2 voucher. It also copies the receiver address from Receptor.Domicilio,
    ''' so that object must exist. Its exchange-rate test checks for Nothing instead of zero.
    ''' </summary>
    Private Function FillRowInfo(ByVal Comprobante As cfdv3_2.Comprobante, ByVal Nomina As NominaEntity, ByVal Row As DataRow, ByVal IdBitacora As Integer) As DataRow

        Row("Series_Folios") = Comprobante.serie & Comprobante.folio
        Row("Serie") = Comprobante.serie
        Row("Sucursal") = 1
        Row("Moneda") = Comprobante.Moneda
        ' IIf evaluates both branches. The column gets DBNull when the voucher has no exchange
        ' rate.
        Row("TipodeCambio") = IIf(Comprobante.TipoCambio IsNot Nothing, Comprobante.TipoCambio, DBNull.Value)
        Row("NoControl") = DBNull.Value
        Row("MetodoPago") = Comprobante.metodoDePago
        Row("CondicionesDePago") = Comprobante.condicionesDePago
        Row("FormaPago") = Comprobante.formaDePago
        Row("RFC") = Comprobante.Receptor.rfc
        Row("RazonSocial") = Comprobante.Receptor.nombre
        Row("Calle") = Comprobante.Receptor.Domicilio.calle
        Row("NoExterior") = Comprobante.Receptor.Domicilio.noExterior
        Row("NoInterior") = Comprobante.Receptor.Domicilio.noInterior
        Row("Referencia") = Comprobante.Receptor.Domicilio.referencia
        Row("Colonia") = Comprobante.Receptor.Domicilio.colonia
        Row("Localidad") = Comprobante.Receptor.Domicilio.localidad
        Row("Municipio") = Comprobante.Receptor.Domicilio.municipio
        Row("Estado") = Comprobante.Receptor.Domicilio.estado
        Row("Pais") = Comprobante.Receptor.Domicilio.pais
        Row("CodigoPostal") = Comprobante.Receptor.Domicilio.codigoPostal
        Row("Email") = DBNull.Value
        ' Val reads the leading numeric text: "1500.50" gives 1500.5, and text with no leading
        ' number gives 0.
        Row("Subtotal") = Val(Comprobante.subTotal)
        Row("IVAImporte") = DBNull.Value
        Row("IdBitacora") = IdBitacora
        Row("ErrorMessage") = "Importado OK"
        Row("Total") = Val(Comprobante.total)
        ' Only the first concept is used for ConceptoPago, so a voucher with an empty Conceptos
        ' array throws here.
        Row("ConceptoPago") = Comprobante.Conceptos(0).descripcion
        Row("RegistroPatronal") = Nomina.RegistroPatronal
        Row("NumEmpleado") = Nomina.NumEmpleado
        Row("CURP") = Nomina.Curp
        Row("TipoRegimen") = Nomina.TipoRegimen
        Row("NumSeguridadSocial") = Nomina.NumSeguridadSocial
        Row("FechaPago") = Nomina.FechaPago
        Row("FechaInicialPago") = Nomina.FechaInicialPago
        Row("FechaFinalPago") = Nomina.FechaFinalPago
        Row("NumDiasPagados") = Nomina.NumDiasPagados
        Row("Departamento") = Nomina.Departamento
        Row("CLABE") = Nomina.Clabe
        Row("Banco") = Nomina.Banco
        Row("FechaInicioRelLaboral") = Nomina.FechaInicioRelLaboral
        Row("Antiguedad") = Nomina.Antiguedad
        Row("Puesto") = Nomina.Puesto
        Row("TipoContrato") = Nomina.TipoContrato
        Row("TipoJornada") = Nomina.TipoJornada
        Row("PeriodicidadPago") = Nomina.PeriodicidadPago
        ' The key joins RFC, employee number, start date and end date with no separators. RFC
        ' "R1", employee "15" and two dates give "R115" followed by two 8-digit yyyyMMdd values.
        Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd")
        Row("SalarioBaseCotApor") = Nomina.SalarioBaseCotApoor
        Row("RiesgoPuesto") = Nomina.RiesgoPuesto
        Row("SalarioDiarioIntegrado") = Nomina.SalarioDiarioIntegrado
        ' Movement-specific columns start at "0" so that rows of other kinds never leave them
        ' empty; CreateRecibosBookDataSet overwrites the ones each kind uses.
        Row("DiasHorasExtra") = "0"
        Row("HorasExtra") = "0"
        Row("ImportePagadoHorasExtra") = "0"
        Row("HorasExtra") = "0"
        Row("TipoHorasExtra") = "0"
        Row("DescuentoIncapacidad") = "0"
        Row("DiasIncapacidad") = "0"
        Row("TipoIncapacidad") = "0"
        Return Row
    End Function

    ''' <summary>
    ''' Header fill for a 3.3 voucher; the receiver address columns are not set.
    ''' CreateRecibosBookDataSet calls it once for each movement row.
    ''' </summary>
    Private Function FillRowInfo33(ByVal Comprobante As cfdv3_3.Comprobante, ByVal Nomina As NominaEntity, ByVal Row As DataRow, ByVal IdBitacora As Integer) As DataRow
        Row("Series_Folios") = Comprobante.Serie & Comprobante.Folio
        Row("Serie") = Comprobante.Serie
        Row("Sucursal") = 1
        Row("Moneda") = Comprobante.Moneda
        ' TipoCambio is numeric here, so 0 counts as absent and stores DBNull, while a rate of 1
        ' is stored as 1.
        Row("TipodeCambio") = IIf(Comprobante.TipoCambio <> 0, Comprobante.TipoCambio, DBNull.Value)
        Row("NoControl") = DBNull.Value
        Row("MetodoPago") = Comprobante.MetodoPago
        Row("CondicionesDePago") = Comprobante.CondicionesDePago
        Row("FormaPago") = Comprobante.FormaPago
        Row("RFC") = Comprobante.Receptor.Rfc
        Row("RazonSocial") = Comprobante.Receptor.Nombre
        Row("Email") = DBNull.Value
        ' Val turns the amount into text and parses it back into a number.
        Row("Subtotal") = Val(Comprobante.SubTotal)
        Row("IVAImporte") = DBNull.Value
        Row("IdBitacora") = IdBitacora
        Row("ErrorMessage") = "Importado OK"
        Row("Total") = Val(Comprobante.Total)
        Row("ConceptoPago") = Comprobante.Conceptos(0).Descripcion
        Row("RegistroPatronal") = Nomina.RegistroPatronal
        Row("NumEmpleado") = Nomina.NumEmpleado
        Row("CURP") = Nomina.Curp
        Row("TipoRegimen") = Nomina.TipoRegimen
        Row("NumSeguridadSocial") = Nomina.NumSeguridadSocial
        Row("FechaPago") = Nomina.FechaPago
        Row("FechaInicialPago") = Nomina.FechaInicialPago
        Row("FechaFinalPago") = Nomina.FechaFinalPago
        Row("NumDiasPagados") = Nomina.NumDiasPagados
        Row("Departamento") = Nomina.Departamento
        Row("CLABE") = Nomina.Clabe
        Row("Banco") = Nomina.Banco
        Row("FechaInicioRelLaboral") = Nomina.FechaInicioRelLaboral
        Row("Antiguedad") = Nomina.Antiguedad
        Row("Puesto") = Nomina.Puesto
        Row("TipoContrato") = Nomina.TipoContrato
        Row("TipoJornada") = Nomina.TipoJornada
        Row("PeriodicidadPago") = Nomina.PeriodicidadPago
        ' Same key formula as the 3.2 fill, so rows from either voucher version get matching
        ' ClaveNomina values for the same employee and period.
        Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd")
        Row("SalarioBaseCotApor") = Nomina.SalarioBaseCotApoor
        Row("RiesgoPuesto") = Nomina.RiesgoPuesto
        Row("SalarioDiarioIntegrado") = Nomina.SalarioDiarioIntegrado
        Row("DiasHorasExtra") = "0"
        Row("HorasExtra") = "0"
        Row("ImportePagadoHorasExtra") = "0"
        Row("HorasExtra") = "0"
        Row("TipoHorasExtra") = "0"
        Row("DescuentoIncapacidad") = "0"
        Row("DiasIncapacidad") = "0"
        Row("TipoIncapacidad") = "0"
        Return Row
    End Function

#End Region

End Class
End Namespace
