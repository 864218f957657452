Imports System.Data.SqlClient

Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Correo
Imports LORVAVEX.MINETRA.CoreFoundation.DialogBox
Imports LORVAVEX.MINETRA.CoreFoundation.Variables.Config
Imports LORVAVEX.MINETRA.CoreFoundation.SCC
Imports LORVAVEX.MINETRA.CoreFoundation.SCC.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.SCC.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.PresentationLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.Variables.Config
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.Vigilancia

Namespace BusinessLayer

Partial Public Class CLS_ReciboBAL

#Region "Attributes"

#Region "Data Access"

#End Region

#End Region

#Region "Properties"

#End Region

#Region "Events"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rows of BookDataSet.HeaderTable are changed in place, so the caller's table shows the
    ''' per-row results afterward. Returns 1 only when the number of rows visited equals the table's
    ''' row count and IdBitacora is positive. Otherwise it returns 0, which includes a missing or
    ''' empty header table.
    ''' </summary>
    Public Function GenerarRecibo(ByRef BookDataSet As CLS_BookDataset, Optional ByVal ShowSplashScreen As Boolean = True) As Integer

        Try

            'Estructura de Revision
            If BookDataSet.HeaderTable Is Nothing OrElse BookDataSet.HeaderTable.Rows.Count = 0 _
            Then
                ' Exit Try jumps straight to Return 0, so an absent or empty header table produces
                ' no receipts, no log writes and a result of 0.
                Exit Try
            End If

            '----------------------------------------------------------------------------------------------
            'Inicio del negocio:
            '----------------------------------------------------------------------------------------------
            '
            'Variables de Negocio
            Dim BitacoraBAL As New CLS_BitacoraBAL
            ' The log entry object is filled from GetentityObject below, and its counters, date
            ' and completeness flag are set and saved later through BitacoraBAL.
            Dim BitacoraInfo As New CLS_BitacoraInfo
            ' NumGenerados counts successful receipts only; at the end it is compared with the
            ' number of RFCs to decide whether the log entry is complete.
            Dim NumGenerados As Integer = 0
            ' operacionInfo lives across all RFC groups; the receptor RFC comparison below reuses
            ' it and only rebuilds it when the group changes.
            Dim operacionInfo As New CLS_OperacionInfo
            ' procesado counts every row visited, whichever branch the row takes, and must equal
            ' the table's row count for the final log update to run.
            Dim procesado As Integer = 0
            ' tipomovimienro and ClaveNomina are only overwritten by rows that carry a non-blank
            ' value, so a row with a blank column inherits the previous row's value, even across
            ' RFC groups.
            Dim tipomovimienro As String = ""
            Dim ClaveNomina As String = ""
            Dim IdBitacora As Integer = 0
            Dim countError As Integer = 0

            ' k holds the current row's Procesado value; DBNull is read as 0, meaning not yet
            ' processed.
            Dim k As Integer = 0
            '**************************************************************************************************
            'Obtengo IdBitacora
            '**************************************************************************************************
            With BookDataSet
                ' Only the first header row is read for the log id. A null or blank value leaves
                ' IdBitacora at 0, which later blocks the final log update.
                If Not IsDBNull(.HeaderTable.Rows(0).Item("IdBitacora")) AndAlso Not String.IsNullOrWhiteSpace(.HeaderTable.Rows(0).Item("IdBitacora")) Then
                    IdBitacora = .HeaderTable.Rows(0).Item("IdBitacora")
                End If
            End With
            BitacoraInfo = BitacoraBAL.GetentityObject(IdBitacora)
            '**************************************************************************************************
            'Ejecucion de negocio
            '**************************************************************************************************
            Dim RFCs As String() = Me.GetRFCs(BookDataSet.HeaderTable)
            ' Each RFC is handled as one group and yields at most one receipt; GetRFCs supplies
            ' the list of RFC values.
            For Each RFCx As String In RFCs
                ' The RFC value is placed inside a quoted DataTable filter expression. Only
                ' current rows are selected, so deleted rows are never visited.
                Dim Rows As DataRow() = BookDataSet.HeaderTable.Select(String.Format("RFC = '{0}'", RFCx), "RFC", DataViewRowState.CurrentRows)

                'Aqui debo definir si inicio una nueva relacion de pago a un mismo RFC
                Dim nomina_detalle = New NominaEntity

                Dim operacionInfo_Ant As New CLS_OperacionInfo
                ' countDtl counts the rows of this group that reached the generation branch; the
                ' receipt is built only when it equals Rows.Length.
                Dim countDtl As Integer = 0
                For Each row As DataRow In Rows

                    ' DoEvents lets pending window messages run so the interface keeps repainting
                    ' while a long book is processed.
                    Application.DoEvents()
                    procesado = procesado + 1

                    If IsDBNull(row.Item("Procesado")) Then _
                    k = 0 Else k = row.Item("Procesado")

                    If Not IsDBNull(row.Item("TipoMovimiento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoMovimiento")) Then
                        tipomovimienro = row.Item("TipoMovimiento")
                    End If

                    If Not IsDBNull(row.Item("ClaveNomina")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ClaveNomina")) Then
                        ClaveNomina = row.Item("ClaveNomina")
                    End If



                    ' k holds the row's Procesado, so this branch also depends on the movement type,
                    ' the payroll key and IsValid2Continue. When any of them fails, the Else branch
                    ' below marks every row of the RFC.
                    If k = 0 AndAlso
                        Not String.IsNullOrWhiteSpace(tipomovimienro) AndAlso
                        Not String.IsNullOrWhiteSpace(ClaveNomina) AndAlso
                        IsValid2Continue(ClaveNomina) Then

                        ' This marker stays on the row when the group never reaches the final
                        ' step, for example when another row of the group was rejected before it
                        ' or EntregarA is Nothing.
                        row.Item("ErrorMessage") = "Procesando..."

                        Application.DoEvents()

                        ' The operation and header are rebuilt only when the receptor RFC differs
                        ' from the current group. Within one group they therefore come from the
                        ' first accepted row, and later rows only add detail entries.
                        If operacionInfo.Receptor.Rfc <> RFCx Then

                            ' GetOperationInfo reads the operation data from this row; the
                            ' subtotal, ISR and discount values set further down are written onto
                            ' the object it returns.
                            operacionInfo = GetOperationInfo(row)

                            '--------------------------------------------------------------
                            nomina_detalle = New NominaEntity
                            ' Each header field is copied only when its column is neither DBNull
                            ' nor blank; otherwise the entity keeps its default value for that
                            ' field.
                            With nomina_detalle

                                ' Version is fixed here rather than read from the row.
                                .Version = "1.1"
                                If Not IsDBNull(row.Item("RegistroPatronal")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("RegistroPatronal")) Then _
                                    .RegistroPatronal = row.Item("RegistroPatronal")

                                If Not IsDBNull(row.Item("NumEmpleado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("NumEmpleado")) Then _
                                    .NumEmpleado = row.Item("NumEmpleado")

                                If Not IsDBNull(row.Item("CURP")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CURP")) Then _
                                    .Curp = row.Item("CURP")


                                If Not IsDBNull(row.Item("TipoRegimen")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoRegimen")) Then _
                                    .TipoRegimen = row.Item("TipoRegimen")

                                If Not IsDBNull(row.Item("NumSeguridadSocial")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("NumSeguridadSocial")) Then _
                                    .NumSeguridadSocial = row.Item("NumSeguridadSocial")

                                If Not IsDBNull(row.Item("FechaPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaPago")) Then _
                                    .FechaPago = row.Item("FechaPago")

                                If Not IsDBNull(row.Item("FechaInicialPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaInicialPago")) Then _
                                    .FechaInicialPago = row.Item("FechaInicialPago")

                                If Not IsDBNull(row.Item("FechaFinalPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaFinalPago")) Then _
                                    .FechaFinalPago = row.Item("FechaFinalPago")

                                If Not IsDBNull(row.Item("NumDiasPagados")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("NumDiasPagados")) Then _
                                    .NumDiasPagados = row.Item("NumDiasPagados")

                                If Not IsDBNull(row.Item("Departamento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Departamento")) Then _
                                    .Departamento = row.Item("Departamento")

                                If Not IsDBNull(row.Item("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CLABE")) Then _
                                    .Clabe = row.Item("CLABE")

                                If Not IsDBNull(row.Item("Banco")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Banco")) Then _
                                    .Banco = row.Item("Banco")

                                If Not IsDBNull(row.Item("FechaInicioRelLaboral")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaInicioRelLaboral")) Then _
                                    .FechaInicioRelLaboral = row.Item("FechaInicioRelLaboral")

                                If Not IsDBNull(row.Item("Antiguedad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Antiguedad")) Then _
                                    .Antiguedad = row.Item("Antiguedad")

                                If Not IsDBNull(row.Item("Puesto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Puesto")) Then _
                                    .Puesto = row.Item("Puesto")

                                If Not IsDBNull(row.Item("TipoContrato")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoContrato")) Then _
                                    .TipoContrato = row.Item("TipoContrato")

                                If Not IsDBNull(row.Item("TipoJornada")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoJornada")) Then _
                                    .TipoJornada = row.Item("TipoJornada")

                                If Not IsDBNull(row.Item("PeriodicidadPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("PeriodicidadPago")) Then _
                                    .PeriodicidadPago = row.Item("PeriodicidadPago")

                                If Not IsDBNull(row.Item("SalarioBaseCotApor")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SalarioBaseCotApor")) Then _
                                    .SalarioBaseCotApoor = row.Item("SalarioBaseCotApor")

                                If Not IsDBNull(row.Item("RiesgoPuesto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("RiesgoPuesto")) Then _
                                    .RiesgoPuesto = row.Item("RiesgoPuesto")

                                If Not IsDBNull(row.Item("SalarioDiarioIntegrado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SalarioDiarioIntegrado")) Then _
                                    .SalarioDiarioIntegrado = row.Item("SalarioDiarioIntegrado")

                            End With
                            '--------------------------------------------------------------


                        End If


                        ' The movement type is trimmed and upper-cased, so " p " is handled as
                        ' "P".
                        Select Case tipomovimienro.Trim.ToUpper

                            Case "P"  'Percepciones

                                'Percepciones y/o detalle
                                Dim persepcionEntity As PercepcionEntity

                                ' The container is created on the group's first perception and
                                ' then reused, so all perception rows of the group collect in one
                                ' list.
                                If nomina_detalle.PercepcionesEntity Is Nothing Then
                                    nomina_detalle.PercepcionesEntity = New PercepcionesEntity
                                End If
                                persepcionEntity = New PercepcionEntity

                                With persepcionEntity
                                    If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then _
                                        .Clave = row.Item("Clave").ToString
                                    If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then _
                                        .Concepto = row.Item("Concepto").ToString
                                    If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then _
                                        .ImporteExento = row.Item("ImporteExento")
                                    If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then _
                                        .ImporteGravado = row.Item("ImporteGravado")
                                    If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then _
                                        .TipoPercepcion = row.Item("TipoPercepcion_Deduccion")

                                End With

                                'Acumulados de muestro resumen
                                nomina_detalle.PercepcionesEntity.PersepcionEntity.Add(persepcionEntity)


                            ' Deductions use the same create-on-first-use container. Whether a
                            ' deduction counts as ISR or as discount is decided only at the end of
                            ' the group, from its TipoDeduccion.
                            Case "D"  'Deducciones

                                'Deducciones y/o Detalle
                                Dim xDeduccion As DeduccionEntity
                                If nomina_detalle.DeduccionesEntity Is Nothing Then
                                    nomina_detalle.DeduccionesEntity = New DeduccionesEntity
                                End If
                                xDeduccion = New DeduccionEntity

                                With xDeduccion
                                    If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then _
                                        .Clave = row.Item("Clave").ToString
                                    If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then _
                                        .Concepto = row.Item("Concepto").ToString
                                    If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then _
                                        .ImporteExento = row.Item("ImporteExento")
                                    If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then _
                                        .ImporteGravado = row.Item("ImporteGravado")
                                    If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then _
                                        .TipoDeduccion = row.Item("TipoPercepcion_Deduccion")

                                End With

                                nomina_detalle.DeduccionesEntity.DeduccionEntity.Add(xDeduccion)

                            Case "I"  'Incapacidad

                                'Incapacidad
                                Dim xincapacidad As IncapacidadEntity
                                If nomina_detalle.IncapacidadEntity Is Nothing Then
                                    nomina_detalle.IncapacidadEntity = New List(Of IncapacidadEntity)
                                End If
                                xincapacidad = New IncapacidadEntity

                                With xincapacidad
                                    If Not IsDBNull(row.Item("DescuentoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DescuentoIncapacidad")) Then _
                                        .Descuento = row.Item("DescuentoIncapacidad")

                                    If Not IsDBNull(row.Item("TipoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoIncapacidad")) Then _
                                        .TipoIncapacidad = row.Item("TipoIncapacidad")

                                    If Not IsDBNull(row.Item("DiasIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DiasIncapacidad")) Then _
                                        .DiasIncapacidad = row.Item("DiasIncapacidad")
                                End With

                                nomina_detalle.IncapacidadEntity.Add(xincapacidad)

                            ' Each H row adds one overtime entry to its own list, built the same
                            ' way.
                            Case "H"  'Horas Extra

                                'Horas Extra
                                Dim xHorasExtra As HoraExtraEntity
                                If nomina_detalle.HorasExtraEntity Is Nothing Then
                                    nomina_detalle.HorasExtraEntity = New List(Of HoraExtraEntity)
                                End If
                                xHorasExtra = New HoraExtraEntity

                                With xHorasExtra
                                    If Not IsDBNull(row.Item("DiasHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DiasHorasExtra")) Then _
                                        .Dias = row.Item("DiasHorasExtra")

                                    If Not IsDBNull(row.Item("HorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("HorasExtra")) Then _
                                        .HorasExtra = row.Item("HorasExtra")

                                    If Not IsDBNull(row.Item("ImportePagadoHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImportePagadoHorasExtra")) Then _
                                        .ImportePagado = row.Item("ImportePagadoHorasExtra")

                                    If Not IsDBNull(row.Item("TipoHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoHorasExtra")) Then _
                                        .TipoHoras = row.Item("TipoHorasExtra")


                                End With

                                nomina_detalle.HorasExtraEntity.Add(xHorasExtra)

                            ' Any other movement type adds no entry but still counts toward
                            ' countDtl, so it does not stop the group from completing.
                            Case Else
                                'Pass
                        End Select

                        countDtl = countDtl + 1

                        ' The group is finished only when every selected row came through the
                        ' generation branch. Example: a group of three rows triggers generation on
                        ' its third accepted row, but if one row was rejected, countDtl stops at
                        ' two and no receipt is created for that RFC.
                        If Rows.Length = countDtl Then


                            ' Without any perception, Subtotal and the detail unit values are left
                            ' untouched here.
                            If nomina_detalle.PercepcionesEntity IsNot Nothing AndAlso nomina_detalle.PercepcionesEntity.PersepcionEntity.Count > 0 Then

                                For Each percepcionXXX As PercepcionEntity In nomina_detalle.PercepcionesEntity.PersepcionEntity
                                    ' Totals are added onto the entity's current values, and this
                                    ' block runs only on the group's last row.
                                    nomina_detalle.PercepcionesEntity.TotalExento = nomina_detalle.PercepcionesEntity.TotalExento + percepcionXXX.ImporteExento
                                    nomina_detalle.PercepcionesEntity.TotalGravado = nomina_detalle.PercepcionesEntity.TotalGravado + percepcionXXX.ImporteGravado
                                Next

                                ' Subtotal is exento plus gravado. Example: perceptions of 100
                                ' exento/400 gravado and 0/500 give TotalExento 100, TotalGravado
                                ' 900 and Subtotal 1000.
                                operacionInfo.Subtotal = nomina_detalle.PercepcionesEntity.TotalExento + nomina_detalle.PercepcionesEntity.TotalGravado

                                '-------------------------------------------------------------
                                For Each item_detalle In operacionInfo.Detalle
                                    ' Every detail line of the operation gets the whole subtotal
                                    ' as its unit value, so with the example above each line shows
                                    ' 1000.
                                    item_detalle.ValorUnitario = operacionInfo.Subtotal
                                Next
                                '-------------------------------------------------------------

                            End If


                            'para los condeptos de deduccion de tipo (impuestos retenidos)
                            If nomina_detalle.DeduccionesEntity IsNot Nothing AndAlso nomina_detalle.DeduccionesEntity.DeduccionEntity.Count > 0 Then

                                ' Deducciones_tot adds both amounts of every deduction not of type
                                ' 002 and becomes the discount amount.
                                Dim Deducciones_tot As Decimal = 0
                                For Each deduccionXXX As DeduccionEntity In nomina_detalle.DeduccionesEntity.DeduccionEntity
                                    ' Deductions of type "002" go to IsrRetenido and stay out of
                                    ' the discount totals. IsrRetenido is added up, so with
                                    ' several "002" rows all of them are kept.
                                    ' Example: "002" gravado 200 plus "001" gravado 300 gives
                                    ' DescuentoImporte 300 and IsrRetenido 200.
                                    If deduccionXXX.TipoDeduccion <> "002" Then
                                        nomina_detalle.DeduccionesEntity.TotalExento = nomina_detalle.DeduccionesEntity.TotalExento + deduccionXXX.ImporteExento
                                        nomina_detalle.DeduccionesEntity.TotalGravado = nomina_detalle.DeduccionesEntity.TotalGravado + deduccionXXX.ImporteGravado
                                        Deducciones_tot = Deducciones_tot + deduccionXXX.ImporteGravado + deduccionXXX.ImporteExento
                                    Else
                                        operacionInfo.IsrRetenido = operacionInfo.IsrRetenido + deduccionXXX.ImporteGravado + deduccionXXX.ImporteExento
                                    End If
                                Next

                                ' DescuentoImporte is set whenever any deduction exists, so a
                                ' group whose only deductions are type 002 gets a discount of 0.
                                operacionInfo.DescuentoImporte = Deducciones_tot
                                operacionInfo.MotivoDescuento = "Deducciones nómina"

                            End If


                            ' When EntregarA is Nothing, nothing is generated and neither the rows
                            ' nor the log are updated for this group.
                            If operacionInfo IsNot Nothing AndAlso operacionInfo.EntregarA IsNot Nothing AndAlso nomina_detalle IsNot Nothing Then

                                Dim HasError As Boolean = False
                                Dim ErrorMessage As String = String.Empty
                                Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing

                                Try

                                    ' Only a successful call increments NumGenerados. An exception
                                    ' here is caught so that the remaining RFC groups still run.
                                    ComprobanteInfo = CreateCfdWithLorvavexLibrary2(operacionInfo, nomina_detalle)
                                    NumGenerados = NumGenerados + 1
                                Catch ex As Exception
                                    countError = countError + 1
                                    ErrorMessage = ex.Message

                                    ' Messages are capped at 3999 characters, so a 5000-character
                                    ' message keeps its first 3999.
                                    If ErrorMessage.Length > 3999 Then _
                                    ErrorMessage = ErrorMessage.Substring(0, 3999)

                                    ' The message goes first onto the current row and then, in the
                                    ' loop below, onto every row of the group.
                                    row.Item("ErrorMessage") = ErrorMessage
                                    HasError = True
                                End Try

                                Dim dstr As String = ""

                                For Each row_det As DataRow In Rows


                                    ' dstr collects the group's Num_Doc values in row order
                                    ' separated by commas, for example "A1, A2, A3", and
                                    ' identifies the rows for the data layer update.
                                    dstr &= IIf(String.IsNullOrEmpty(dstr), row_det("Num_Doc"), ", " & row_det("Num_Doc"))
                                    row_det.Item("ErrorMessage") = IIf(HasError, ErrorMessage, "OK")
                                    ' A failed group goes back to Procesado 0, so a later call
                                    ' treats it as unprocessed. A successful one is set to 1 and
                                    ' afterwards falls into the Else branch below.
                                    row_det.Item("Procesado") = IIf(HasError, 0, 1)
                                Next

                                '--------------------------------------------------------------
                                'Actualizar registro?
                                If Not HasError Then
                                    ' The folio is passed both joined and as separate values; the
                                    ' joined form is series followed by number, so series "A" and
                                    ' number 15 give "A15".
                                    m_ReciboDAL.Update(ComprobanteInfo.Id, ComprobanteInfo.ComprobanteBookId, dstr, $"{ComprobanteInfo.FolioSeries}{ComprobanteInfo.FolioNumber}", ComprobanteInfo.FolioSeries, ComprobanteInfo.FolioNumber)
                                Else
                                    ' The failure overload records the error text against the same
                                    ' list of document numbers.
                                    m_ReciboDAL.Update(ErrorMessage, dstr)
                                End If

                                ' The running count is saved after each group, so the log shows
                                ' progress even if a later group throws and ends the loop.
                                BitacoraInfo.NumRecinosGenerados = NumGenerados
                                BitacoraBAL.Save(BitacoraInfo)

                                Application.DoEvents()

                            End If

                        End If

                    Else

                        ' Rows already at Procesado = 1 are left untouched. Otherwise all rows of
                        ' the RFC, not just this one, get the message; only a key that already
                        ' has a receipt sets Procesado = 1, a blank movement type or key does not.
                        If IsDBNull(row.Item("Procesado")) OrElse row.Item("Procesado") <> 1 Then

                            ' SinDatos is true only for a blank movement type or payroll key. A
                            ' key rejected by IsValid2Continue, or a row whose Procesado is not 0,
                            ' gets the already-processed message instead.
                            Dim SinDatos As Boolean = String.IsNullOrWhiteSpace(tipomovimienro) OrElse String.IsNullOrWhiteSpace(ClaveNomina)
                            For Each row_det As DataRow In Rows
                                row_det.Item("ErrorMessage") = IIf(SinDatos, "Tipo de movimiento o clave de nómina vacíos.", "Este recibo ya fue procesado.")
                                If Not SinDatos Then row_det.Item("Procesado") = 1
                            Next

                        End If

                    End If
                Next
            Next

            '----------------------------------------------------------------------------------------------


            If procesado = BookDataSet.HeaderTable.Rows.Count AndAlso IdBitacora > 0 Then
                'Paso a grabar la bitacora
                Try
                    ' The generation time is cut to whole seconds, so 10:15:30.742 is stored as
                    ' 10:15:30.
                    Dim Ahora As DateTime = Now
                    BitacoraInfo.FechaGeneracion = New DateTime(Ahora.Year, Ahora.Month, Ahora.Day, Ahora.Hour, Ahora.Minute, Ahora.Second)
                    ' Completo is true only when there is one successful receipt per RFC; with
                    ' three RFCs and two receipts it is False.
                    If NumGenerados = RFCs.Length Then
                        BitacoraInfo.Completo = True
                    Else
                        BitacoraInfo.Completo = False
                    End If
                    ' A failure while saving the final log entry is swallowed, so the method still
                    ' returns 1.
                    BitacoraBAL.Save(BitacoraInfo)


                Catch ex As Exception
                End Try

                Return 1
            End If


        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the message; the original exception
            ' type and stack trace are not passed on.
            Throw New Exception(ex.Message)
        End Try

        ' Reached for an empty header table or when the final condition fails. In the latter case
        ' receipts may still have been generated and saved.
        Return 0

    End Function

#End Region

#Region "CreateCfdWithLorvavexLibrary"

#End Region

#Region "Event Methods"

#End Region


End Class

End Namespace
