' Builds payroll receipts from the header rows of a book dataset and issues one receipt per RFC.
' GenerarRecibo groups the rows by RFC. It turns each qualifying row into a perception, deduction,
' disability or overtime item on a NominaEntity. Once every row of an RFC has qualified, it totals
' the items into the operation from GetOperationInfo and creates the CFD with
' CreateCfdWithLorvavexLibrary2. Each row's outcome is written back into the dataset's
' ErrorMessage and Procesado columns and through m_ReciboDAL. The CLS_BitacoraInfo log entry is
' saved after each receipt attempt and once more when the whole table has been walked.
Option Explicit On

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak

Namespace BusinessLayer
Partial Public Class CLS_ReciboBAL

    ''' <summary>
    ''' Returns 1 only when every header row was reached and the first row carried a positive
    ''' IdBitacora, and 0 otherwise, including for a missing or empty header table. The dataset rows
    ''' are modified in place. Any exception not caught inside is rethrown as a new Exception that
    ''' keeps only the message.
    ''' </summary>
    Public Function GenerarRecibo(ByRef SplashScreen As DevExpress.XtraSplashScreen.SplashScreenManager,
                                            ByRef BookDataSet As CLS_BookDataset,
                                            Optional ShowSplashScreen As Boolean = True) As Integer
        Try
            ' A Nothing table and a table with zero rows both fall straight through to the final
            ' Return 0.
            If BookDataSet.HeaderTable IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count <> 0 Then
                Dim BitacoraBAL As New CLS_BitacoraBAL
                Dim Bitacora As New CLS_BitacoraInfo
                Dim RecibosGeneradosCount As Integer = 0

                Dim LastOperation As New CLS_OperacionInfo
                Dim Processed As Integer = 0
                Dim TipoMovimiento As String = ""
                Dim ClaveNomina As String = ""

                Dim idBitacora As Integer = 0
                Dim ArchivosCount As Integer = 0
                Dim RecibosConError As Integer = 0

                ' The log id is read from the first row only and stays 0 when that cell is null or
                ' blank. A zero id still loads a log entity below, but it blocks the final
                ' completion update.
                If Not IsDBNull(BookDataSet.HeaderTable.Rows(0).Item("IdBitacora")) _
                        AndAlso Not String.IsNullOrWhiteSpace(BookDataSet.HeaderTable.Rows(0).Item("IdBitacora")) Then
                    idBitacora = BookDataSet.HeaderTable.Rows(0).Item("IdBitacora")
                End If

                ' This log entity is the one saved after each receipt attempt and at the end, so
                ' its counters reflect the whole run.
                Bitacora = BitacoraBAL.GetentityObject(idBitacora)

                ' Each RFC in this array gets its own pass over its rows, and its length is the
                ' target count for marking the log complete.
                Dim RFCArray As String() = GetRFCs(BookDataSet.HeaderTable)

                For Each RFC In RFCArray
                    ' Selects the current, non-deleted rows whose RFC matches, sorted by RFC. The
                    ' RFC text is embedded directly between quotes in the filter expression.
                    Dim adeCliente As DataRow() = BookDataSet.HeaderTable.Select(String.Format("RFC = '{0}'", RFC), "RFC", DataViewRowState.CurrentRows)
                    ' A fresh voucher per RFC, but it is normally replaced when the first
                    ' qualifying row of the RFC triggers a new operation.
                    Dim Voucher As New CFDLib.Entities.NominaEntity
                    Dim OperacionInfo As New CLS_OperacionInfo
                    Dim RenglonClienteIndex As Integer = 0

                    For Each rowCliente As DataRow In adeCliente
                        ' Lets the UI repaint between rows, since the whole run executes on the
                        ' calling thread.
                        Application.DoEvents()
                        ' Counts every row visited, qualifying or not. It is compared with the
                        ' table's row count at the end to decide whether the run covered the whole
                        ' table.
                        ArchivosCount += 1

                        ' A null Procesado is treated as 0, meaning not yet processed.
                        If IsDBNull(rowCliente.Item("Procesado")) Then
                            Processed = 0
                        Else
                            Processed = rowCliente.Item("Procesado")
                        End If

                        ' TipoMovimiento and ClaveNomina are only overwritten by non-blank values.
                        ' A blank cell therefore inherits the value from the previous row, even
                        ' one belonging to an earlier RFC.
                        If Not IsDBNull(rowCliente.Item("TipoMovimiento")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoMovimiento")) Then
                            TipoMovimiento = rowCliente.Item("TipoMovimiento")
                        End If

                        If Not IsDBNull(rowCliente.Item("ClaveNomina")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("ClaveNomina")) Then
                            ClaveNomina = rowCliente.Item("ClaveNomina")
                        End If

                        ' A row qualifies only when it is unprocessed, has a movement type and
                        ' payroll key (possibly inherited), and IsValid2Continue accepts the key.
                        ' Otherwise the Else branch below marks the RFC's rows.
                        If Processed = 0 AndAlso Not String.IsNullOrWhiteSpace(TipoMovimiento) AndAlso Not String.IsNullOrWhiteSpace(ClaveNomina) AndAlso IsValid2Continue(ClaveNomina) Then
                            ' Shown in the row while it is being worked on. It stays there if no
                            ' receipt is attempted for this RFC.
                            rowCliente.Item("ErrorMessage") = "Procesando..."
                            Application.DoEvents()

                            ' Refreshes the splash screen's remaining-time display from the RFC
                            ' list and the running success and error counts.
                            If ShowSplashScreen Then SetTiempoRestante(SplashScreen, RFCArray, RecibosGeneradosCount, RecibosConError)

                            ' LastOperation survives across RFCs, so comparing its receptor RFC
                            ' with the current one starts a new operation and voucher exactly once
                            ' per RFC. Later rows of the same RFC only add items to the existing
                            ' voucher.
                            If LastOperation.Receptor.Rfc <> RFC Then
                                'Obtenemos la Operación 
                                LastOperation = GetOperationInfo(rowCliente)
                                'Ahora creamos el Nomina para la conceptos de la empresa
                                Voucher = New CFDLib.Entities.NominaEntity
                                With Voucher
                                    ' Every voucher gets the fixed version "1.1". The header
                                    ' fields below are copied from the first qualifying row of the
                                    ' RFC only, and each is left unset when its cell is null or
                                    ' blank.
                                    .Version = "1.1"
                                    If Not IsDBNull(rowCliente.Item("RegistroPatronal")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("RegistroPatronal")) Then
                                        'Registro Patroonal
                                        .RegistroPatronal = rowCliente.Item("RegistroPatronal")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("NumEmpleado")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("NumEmpleado")) Then
                                        'Número de Empleado
                                        .NumEmpleado = rowCliente.Item("NumEmpleado")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("CURP")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("CURP")) Then
                                        'Clave única de Registro Población
                                        .Curp = rowCliente.Item("CURP")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("TipoRegimen")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoRegimen")) Then
                                        'Tipo de Regimen
                                        .TipoRegimen = rowCliente.Item("TipoRegimen")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("NumSeguridadSocial")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("NumSeguridadSocial")) Then
                                        'Número de seguro social
                                        .NumSeguridadSocial = rowCliente.Item("NumSeguridadSocial")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("FechaPago")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("FechaPago")) Then
                                        'Fecha de Pago
                                        .FechaPago = rowCliente.Item("FechaPago")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("FechaInicialPago")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("FechaInicialPago")) Then
                                        'Fecha Inicial de Pago
                                        .FechaInicialPago = rowCliente.Item("FechaInicialPago")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("FechaFinalPago")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("FechaFinalPago")) Then
                                        'Fecha de Pago Final
                                        .FechaFinalPago = rowCliente.Item("FechaFinalPago")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("NumDiasPagados")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("NumDiasPagados")) Then
                                        'Número de días Pagados
                                        .NumDiasPagados = rowCliente.Item("NumDiasPagados")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("Departamento")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Departamento")) Then
                                        'Departamento
                                        .Departamento = rowCliente.Item("Departamento")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("CLABE")) Then
                                        'Clabe Bancaria SPEI
                                        .Clabe = rowCliente.Item("CLABE")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("Banco")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Banco")) Then
                                        'Banco donde se efectuo el pago
                                        .Banco = rowCliente.Item("Banco")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("FechaInicioRelLaboral")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("FechaInicioRelLaboral")) Then
                                        'Fecha de Inicio de la Relación Laboral
                                        .FechaInicioRelLaboral = rowCliente.Item("FechaInicioRelLaboral")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("Antiguedad")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Antiguedad")) Then
                                        'Antigüedad
                                        .Antiguedad = rowCliente.Item("Antiguedad")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("Puesto")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Puesto")) Then
                                        'Puesto
                                        .Puesto = rowCliente.Item("Puesto")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("TipoContrato")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoContrato")) Then
                                        'Tipo de Contrato
                                        .TipoContrato = rowCliente.Item("TipoContrato")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("TipoJornada")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoJornada")) Then
                                        'Tipo de Jornada
                                        .TipoJornada = rowCliente.Item("TipoJornada")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("PeriodicidadPago")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("PeriodicidadPago")) Then
                                        'Periodicidad de Pago
                                        .PeriodicidadPago = rowCliente.Item("PeriodicidadPago")
                                    End If
                                    ' Values other than Clave and Concepto are assigned without an
                                    ' explicit ToString, relying on implicit conversion. A cell
                                    ' that cannot convert throws outside the inner Try and aborts
                                    ' the whole run through the outer Catch.
                                    If Not IsDBNull(rowCliente.Item("SalarioBaseCotApor")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("SalarioBaseCotApor")) Then
                                        'Salario base de cotización
                                        .SalarioBaseCotApoor = rowCliente.Item("SalarioBaseCotApor")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("RiesgoPuesto")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("RiesgoPuesto")) Then
                                        'Riesgo de Puesto
                                        .RiesgoPuesto = rowCliente.Item("RiesgoPuesto")
                                    End If
                                    If Not IsDBNull(rowCliente.Item("SalarioDiarioIntegrado")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("SalarioDiarioIntegrado")) Then
                                        'Salario Diario Integrado
                                        .SalarioDiarioIntegrado = rowCliente.Item("SalarioDiarioIntegrado")
                                    End If
                                End With
                            End If

                            'Según el tipo de movimiento lo asignamos al espacio al voucher del recibo
                            Select Case TipoMovimiento.Trim.ToUpper
                                Case "P"
                                    'Percepción
                                    With Voucher
                                        ' The container is created lazily on the first perception
                                        ' of the voucher, so a voucher with no P rows keeps
                                        ' PercepcionesEntity as Nothing. The totals step relies on
                                        ' that null check.
                                        If .PercepcionesEntity Is Nothing Then
                                            .PercepcionesEntity = New CFDLib.Entities.PercepcionesEntity
                                        End If
                                        Dim item As New CFDLib.Entities.PercepcionEntity
                                        With item
                                            If Not IsDBNull(rowCliente.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Clave")) Then
                                                .Clave = rowCliente.Item("Clave").ToString
                                            End If
                                            If Not IsDBNull(rowCliente.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Concepto")) Then
                                                .Concepto = rowCliente.Item("Concepto").ToString
                                            End If
                                            If Not IsDBNull(rowCliente.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("ImporteExento")) Then
                                                .ImporteExento = rowCliente.Item("ImporteExento")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("ImporteGravado")) Then
                                                .ImporteGravado = rowCliente.Item("ImporteGravado")
                                            End If
                                            ' The shared column TipoPercepcion_Deduccion supplies
                                            ' the perception type here and the deduction type in
                                            ' the D branch.
                                            If Not IsDBNull(rowCliente.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoPercepcion_Deduccion")) Then
                                                .TipoPercepcion = rowCliente.Item("TipoPercepcion_Deduccion")
                                            End If
                                        End With
                                        .PercepcionesEntity.PersepcionEntity.Add(item)
                                    End With
                                Case "D"
                                    'Deducción
                                    With Voucher
                                        ' Created lazily like the perceptions. The deduction type
                                        ' copied below is what the "002" test during totalling
                                        ' reads.
                                        If .DeduccionesEntity Is Nothing Then
                                            .DeduccionesEntity = New CFDLib.Entities.DeduccionesEntity
                                        End If
                                        Dim ded As New CFDLib.Entities.DeduccionEntity
                                        With ded
                                            If Not IsDBNull(rowCliente.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Clave")) Then
                                                .Clave = rowCliente.Item("Clave").ToString
                                            End If
                                            If Not IsDBNull(rowCliente.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("Concepto")) Then
                                                .Concepto = rowCliente.Item("Concepto").ToString
                                            End If
                                            If Not IsDBNull(rowCliente.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("ImporteExento")) Then
                                                .ImporteExento = rowCliente.Item("ImporteExento")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("ImporteGravado")) Then
                                                .ImporteGravado = rowCliente.Item("ImporteGravado")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoPercepcion_Deduccion")) Then
                                                .TipoDeduccion = rowCliente.Item("TipoPercepcion_Deduccion")
                                            End If
                                        End With
                                        .DeduccionesEntity.DeduccionEntity.Add(ded)
                                    End With
                                Case "I"
                                    'Incapacidades
                                    With Voucher
                                        ' Disabilities and overtime use plain lists created on
                                        ' first use rather than wrapper entities with totals.
                                        If .IncapacidadEntity Is Nothing Then
                                            .IncapacidadEntity = New List(Of CFDLib.Entities.IncapacidadEntity)
                                        End If
                                        Dim inc As New CFDLib.Entities.IncapacidadEntity
                                        With inc
                                            If Not IsDBNull(rowCliente.Item("DescuentoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("DescuentoIncapacidad")) Then
                                                .Descuento = rowCliente.Item("DescuentoIncapacidad")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("TipoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoIncapacidad")) Then
                                                .TipoIncapacidad = rowCliente.Item("TipoIncapacidad")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("DiasIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("DiasIncapacidad")) Then
                                                .DiasIncapacidad = rowCliente.Item("DiasIncapacidad")
                                            End If
                                        End With
                                        .IncapacidadEntity.Add(inc)
                                    End With
                                Case "H"
                                    'Horas Extra
                                    With Voucher
                                        If .HorasExtraEntity Is Nothing Then
                                            .HorasExtraEntity = New List(Of CFDLib.Entities.HoraExtraEntity)
                                        End If
                                        Dim hex As New CFDLib.Entities.HoraExtraEntity
                                        With hex
                                            If Not IsDBNull(rowCliente.Item("DiasHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("DiasHorasExtra")) Then
                                                .Dias = rowCliente.Item("DiasHorasExtra")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("HorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("HorasExtra")) Then
                                                .HorasExtra = rowCliente.Item("HorasExtra")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("ImportePagadoHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("ImportePagadoHorasExtra")) Then
                                                .ImportePagado = rowCliente.Item("ImportePagadoHorasExtra")
                                            End If
                                            If Not IsDBNull(rowCliente.Item("TipoHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(rowCliente.Item("TipoHorasExtra")) Then
                                                .TipoHoras = rowCliente.Item("TipoHorasExtra")
                                            End If
                                        End With
                                        .HorasExtraEntity.Add(hex)
                                    End With
                            End Select

                            ' Counts only qualifying rows of this RFC, so it reaches
                            ' adeCliente.Length only if every selected row passed the check above.
                            RenglonClienteIndex += 1

                            ' True only on the last row, and only when every row of the RFC
                            ' qualified. If any row was skipped, no totals are computed and no
                            ' receipt is created for this RFC in this run.
                            If adeCliente.Length = RenglonClienteIndex Then
                                'Revisamos si hay Percepciones
                                If Voucher.PercepcionesEntity IsNot Nothing AndAlso
                                        Voucher.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                                    ' The totals are added onto whatever the new
                                    ' PercepcionesEntity starts with. For example, perceptions of
                                    ' 1000 exempt plus 500 taxed and 0 exempt plus 2000 taxed give
                                    ' TotalExento 1000, TotalGravado 2500 and Subtotal 3500.
                                    For Each Percepcion As CFDLib.Entities.PercepcionEntity In Voucher.PercepcionesEntity.PersepcionEntity
                                        With Voucher.PercepcionesEntity
                                            .TotalExento += Percepcion.ImporteExento
                                            .TotalGravado += Percepcion.ImporteGravado
                                        End With
                                    Next
                                    LastOperation.Subtotal = Voucher.PercepcionesEntity.TotalExento + Voucher.PercepcionesEntity.TotalGravado
                                    ' Every detail line of the operation receives the full
                                    ' perception subtotal as its unit value.
                                    For Each op In LastOperation.Detalle
                                        op.ValorUnitario = LastOperation.Subtotal
                                    Next
                                End If

                                If Voucher.DeduccionesEntity IsNot Nothing AndAlso
                                        Voucher.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                                    Dim TotalDeducciones As Decimal = 0
                                    For Each Deduccion As CFDLib.Entities.DeduccionEntity In Voucher.DeduccionesEntity.DeduccionEntity
                                        With Voucher.DeduccionesEntity
                                            .TotalExento += Deduccion.ImporteExento
                                            .TotalGravado += Deduccion.ImporteGravado
                                        End With
                                        ' TotalDeducciones sums both amounts of every deduction
                                        ' regardless of type.
                                        TotalDeducciones += Deduccion.ImporteGravado + Deduccion.ImporteExento
                                        ' Only deductions typed "002" add to IsrRetenido. If
                                        ' several have that type, all of them are added. If none
                                        ' does, IsrRetenido keeps whatever LastOperation already held.
                                        If Deduccion.TipoDeduccion = "002" Then
                                            LastOperation.IsrRetenido += Deduccion.ImporteGravado + Deduccion.ImporteExento
                                        End If
                                    Next
                                    ' For example, a type "002" deduction of 300 and another
                                    ' deduction of 200, with IsrRetenido starting at 0, give
                                    ' TotalDeducciones 500, IsrRetenido 300 and DescuentoImporte
                                    ' 200.
                                    LastOperation.DescuentoImporte = TotalDeducciones - LastOperation.IsrRetenido
                                    LastOperation.MotivoDescuento = "Deducciones nómina"
                                End If

                                'Si hay una operación pendiente por crear CFD
                                If LastOperation IsNot Nothing AndAlso LastOperation.EntregarA IsNot Nothing AndAlso Voucher IsNot Nothing Then
                                    ' A receipt is attempted only when the operation has an
                                    ' EntregarA value. Otherwise the RFC's rows keep
                                    ' "Procesando..." and their Procesado value is left unchanged.
                                    Dim isError As Boolean = False
                                    Dim MessageErr As String = String.Empty
                                    Dim NewComp As CLS_ComprobanteInfo = Nothing

                                    Try
                                        ' Failures here are caught per receipt, so one failing RFC
                                        ' increments RecibosConError and the loop continues with
                                        ' the next RFC.
                                        NewComp = CreateCfdWithLorvavexLibrary2(LastOperation, Voucher)
                                        ' The UUID is forwarded only when a comprobante came back
                                        ' with a non-empty UUID.
                                        If NewComp IsNot Nothing AndAlso Not String.IsNullOrEmpty(NewComp.UUID) Then
                                            Call SendRecibo2Guardata(NewComp.UUID)
                                        End If
                                        ' Incremented whenever creation does not throw, whether or
                                        ' not a UUID was returned.
                                        RecibosGeneradosCount += 1
                                    Catch ex As Exception
                                        RecibosConError += 1
                                        MessageErr = ex.Message
                                        ' Truncation keeps the stored message at no more than 3999
                                        ' characters.
                                        If MessageErr.Length > 3999 Then MessageErr = MessageErr.Substring(0, 3999)
                                        ' Only the current (last) row gets this here; the loop
                                        ' below then writes the same message to every row of the
                                        ' RFC.
                                        rowCliente.Item("ErrorMessage") = MessageErr
                                        isError = True
                                    End Try

                                    ' Collects Num_Doc values of all the RFC's rows as a
                                    ' comma-separated list, for example "A1, A2, A3". It is the
                                    ' key passed to both m_ReciboDAL.Update overloads.
                                    Dim AdeDocs As String = ""
                                    For Each dr2 In adeCliente
                                        AdeDocs &= IIf(String.IsNullOrEmpty(AdeDocs), dr2.Item("Num_Doc"), ", " & dr2.Item("Num_Doc"))
                                        dr2.Item("ErrorMessage") = IIf(isError, MessageErr, "OK")
                                        ' Success marks every row processed. An error resets them
                                        ' to 0 so a later run will try the RFC again.
                                        dr2.Item("Procesado") = IIf(isError, 0, 1)
                                    Next
                                    If Not isError Then
                                        ' The folio text is the series immediately followed by the
                                        ' number, for example series "A" and number 15 give "A15".
                                        m_ReciboDAL.Update(NewComp.Id, NewComp.ComprobanteBookId, AdeDocs,
                                                           String.Format("{0}{1}", NewComp.FolioSeries, NewComp.FolioNumber), NewComp.FolioSeries, NewComp.FolioNumber)
                                    Else
                                        m_ReciboDAL.Update(MessageErr, AdeDocs)
                                    End If

                                    ' Saving after every receipt attempt keeps the stored success
                                    ' count current even if a later RFC aborts the run.
                                    Bitacora.NumRecinosGenerados = RecibosGeneradosCount
                                    BitacoraBAL.Save(Bitacora)
                                    Application.DoEvents()
                                End If
                            End If

                        Else
                            ' Any unprocessed row that fails the check above marks every row of
                            ' its RFC with a message. Only a key that already has a receipt sets
                            ' Procesado = 1; a blank movement type or payroll key leaves the rows
                            ' open for a later run.
                            If IsDBNull(rowCliente.Item("Procesado")) OrElse rowCliente.Item("Procesado") <> 1 Then
                                ' Because TipoMovimiento and ClaveNomina carry over between rows,
                                ' SinDatos is true only when no earlier row supplied a value
                                ' either.
                                Dim SinDatos As Boolean = String.IsNullOrWhiteSpace(TipoMovimiento) OrElse String.IsNullOrWhiteSpace(ClaveNomina)
                                For Each dr2 In adeCliente
                                    dr2.Item("ErrorMessage") = IIf(SinDatos, "Tipo de movimiento o clave de nómina vacíos.", "Este recibo ya fue procesado.")
                                    If Not SinDatos Then dr2.Item("Procesado") = 1
                                Next
                            End If
                        End If

                    Next
                Next
                'Si ya revisamos todo, actualizamos el Proceso

                If ArchivosCount = BookDataSet.HeaderTable.Rows.Count AndAlso idBitacora > 0 Then
                    ' Failures while updating the log at the end are swallowed, so they never
                    ' change the returned 1.
                    Try
                        Dim Ahora As DateTime = Now
                        ' Rebuilding the DateTime from its parts drops the sub-second part of the
                        ' current time.
                        Bitacora.FechaGeneracion = New DateTime(Ahora.Year, Ahora.Month, Ahora.Day, Ahora.Hour, Ahora.Minute, Ahora.Second)
                        'Revisamos si ya se completaron todos los archivos
                        If RecibosGeneradosCount = RFCArray.Length Then
                            ' Complete only when the number of receipts created without an
                            ' exception equals the number of distinct RFCs returned by GetRFCs.
                            Bitacora.Completo = True
                        Else
                            Bitacora.Completo = False
                        End If

                        ' The last save of the log for this run, carrying the generation time and
                        ' the completion flag.
                        BitacoraBAL.Save(Bitacora)
                    Catch ex As Exception
                    End Try

                    Return 1
                End If
            End If

            ' Also reached when rows were visited but ArchivosCount differs from the table's row
            ' count, or when no positive log id was found.
            Return 0
        Catch ex As Exception
            ' Wrapping the exception keeps its message but drops its original type and stack
            ' trace.
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
End Namespace
