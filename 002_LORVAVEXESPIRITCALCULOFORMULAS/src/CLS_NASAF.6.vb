' Computes one payroll concept per method for a worker and a period, reading and writing entries
' of the concept collection by key. Deductions 66, 68, 71D, 75, 84, 85 and 86, retroactive ISPT
' withholdings 51B and 51C, and day counts (DAGU, DPTU, DIASF, DPXP, DINCAP, DIASM, DIAST, DIASO,
' DIASP) each end in that entry's Total. A captured value in most cases replaces the calculation.
' Otherwise values come from the global gPARAMS02 parameters, the global tables gdtFALTAS,
' gdtAUSENTISMOSc and gdtINCAPACIDADES, or other concepts' Totals. Concept 66 reads 56, 51B reads
' 08A, 31, EX31 and 31A, and 51C reads PGR3, so those must be computed first. Any exception is
' shown in a message box, and the target Total keeps whatever it held at that point.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_NASAF
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets concept 66 by spreading the yearly policy amount gPARAMS02.PolizaSeguroInfonavit over
    ''' the periods of a bimester, using the bimester accumulation held in mANUALES. Example: policy
    ''' 300 and PeriodosBimestre 4 give 75 per regular period. At bimester end, with 225 already
    ''' accumulated, the charge is the remaining 75; with 240 accumulated it is 60.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Concept 56 gates this deduction: if its Total is zero, 66 is forced to
                        ' zero, even when a captured value exists.
                        If .Item("56").Total <> 0 Then
                            ' A captured entry uses the first nonzero of Cap1, Cap2 and Cap3, in
                            ' that order.
                            If .Item("66").Capturado Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                Else
                                    If .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    Else
                                        If .Item("66").Cap3 <> 0 Then
                                            .Item("66").Total = .Item("66").Cap3
                                        Else
                                            ' Reached only when all three captures are zero, so
                                            ' this writes zero.
                                            .Item("66").Total = .Item("66").Cap1
                                        End If
                                    End If
                                End If
                            Else
                                ' Once the bimester accumulation reaches or passes the policy
                                ' amount, nothing more is charged (the Else branch).
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' At bimester end, the difference is charged instead of
                                        ' the per-period share, so the bimester total lands
                                        ' exactly on the policy amount even if earlier shares were
                                        ' rounded or missed.
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        ' Regular periods take an even share, which depends on
                                        ' PeriodosBimestre being nonzero.
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    .Item("66").Total = 0
                                End If
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End With
                End With
            End With

        Catch EX As Exception : MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 68 is set only from a captured Cap1. When nothing is captured, Total is left as it
    ''' was and is not reset to zero.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch EX As Exception : MessageBox.Show("d_68_RESPONSABILIDADES_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 71D is charged only in the period that closes a month, and only when captured.
    ''' </summary>
    Function d_71D_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Total is reset first, so every period that is not a month end, or has no
                    ' capture, charges zero instead of keeping an earlier value.
                    mCONCEPTOS.Item("71D").Total = 0
                    If .IsMesFin Then
                        If mCONCEPTOS.Item("71D").Capturado Then mCONCEPTOS.Item("71D").Total = mCONCEPTOS.Item("71D").Cap1
                    End If
                End With
            End With

        Catch EX As Exception : MessageBox.Show("d_71D_PRESTAMO_PERSONAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into concept 75. Without a capture, Total is left unchanged.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch EX As Exception : MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into concept 84. Without a capture, Total is left unchanged.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch EX As Exception : MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into concept 85. Without a capture, Total is left unchanged.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch EX As Exception : MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into concept 86. Without a capture, Total is left unchanged.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch EX As Exception : MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes withholding 51B on retroactive amounts from concepts 08A, 31 and 31A whose
    ''' Reglamento is 86. For each one, the amount is scaled to a monthly figure (amount / 365 *
    ''' 30.4). That figure is added to a 30-day salary, and the tax increase from the addition gives
    ''' a marginal rate. The rate is then applied to the whole amount. The three results are summed
    ''' and floored at zero.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' impOri holds the tax on the base salary alone. impNvo is recomputed for each concept,
        ' and its ISPT is read right after each call.
        Dim impOri As New CLS_IMPUESTOS
        Dim impNvo As New CLS_IMPUESTOS
        Try
            Dim cnc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim diasPeriodo As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The base is always 30 days of SueldoDiario, whatever the month's length.
            Dim sdlOriginal As Double = mTRABAJADOR.SueldoDiario * 30
            Dim restIsptPersonal As Double = 0
            Dim restanteIsptNomina As Double = 0
            ' The base tax is computed once and reused for all three differences.
            impOri.CalculoReglamento113SinSubsEmp_(sdlOriginal)

            Dim montoRetroactivo, nuevoPeriodo, nuevoTotalSueldo As Double
            Dim diferenciaISPT As Double

            Dim aplicarTasaAlPersonal As Double
            Dim proporcionISPT As Double

            Dim restIsptPTU As Double
            Dim aplicarTasaPTU As Double

            With cnc
                ' A captured 51B takes Cap1 and skips the whole calculation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1

                Else
                    ' Only the 08A result goes to restanteIsptNomina, kept apart from the 31/31A
                    ' accumulation but added back at the end.
                    If .Item("08A").Reglamento = 86 Then
                        montoRetroactivo = .Item("08A").Total
                        ' Example: a retroactive 3650 gives 3650 / 365 * 30.4 = 304 added to the
                        ' monthly base.
                        nuevoPeriodo = montoRetroactivo / 365 * 30.4
                        nuevoTotalSueldo = sdlOriginal + nuevoPeriodo
                        impNvo.CalculoReglamento113SinSubsEmp_(nuevoTotalSueldo)
                        diferenciaISPT = impNvo.ISPT - impOri.ISPT

                        ' A zero amount makes nuevoPeriodo zero. This guard avoids dividing by it
                        ' and contributes nothing instead.
                        If nuevoPeriodo <> 0 Then
                            ' Example: if adding 304 raises ISPT by 30.4, the rate is 0.1, and
                            ' 3650 * 0.1 = 365 is withheld.
                            aplicarTasaAlPersonal = diferenciaISPT / nuevoPeriodo
                            proporcionISPT = montoRetroactivo * aplicarTasaAlPersonal
                            restanteIsptNomina = proporcionISPT
                        Else
                            restanteIsptNomina = 0
                        End If
                    Else
                        restanteIsptNomina = 0
                    End If

                    If (.Item("31").Reglamento = 86) Then
                        ' Concept 31 uses its Total minus EX31's Total, so only that net part is
                        ' taxed here.
                        montoRetroactivo = (.Item("31").Total - .Item("EX31").Total)
                        nuevoPeriodo = montoRetroactivo / 365 * 30.4
                        nuevoTotalSueldo = sdlOriginal + nuevoPeriodo
                        ' impNvo is recalculated on this concept's own new salary. It does not
                        ' build on the 08A step.
                        impNvo.CalculoReglamento113SinSubsEmp_(nuevoTotalSueldo)
                        diferenciaISPT = impNvo.ISPT - impOri.ISPT

                        If nuevoPeriodo <> 0 Then
                            aplicarTasaAlPersonal = diferenciaISPT / nuevoPeriodo
                            proporcionISPT = montoRetroactivo * aplicarTasaAlPersonal
                            ' 31 and 31A accumulate into restIsptPersonal, which starts at zero.
                            restIsptPersonal = restIsptPersonal + proporcionISPT
                        Else
                            restIsptPersonal = restIsptPersonal + 0
                        End If
                    Else
                        restIsptPersonal = restIsptPersonal + 0
                    End If

                    If (.Item("31A").Reglamento = 86) Then
                        ' 31A is taxed on its full Total.
                        montoRetroactivo = .Item("31A").Total
                        nuevoPeriodo = montoRetroactivo / 365 * 30.4
                        nuevoTotalSueldo = sdlOriginal + nuevoPeriodo
                        impNvo.CalculoReglamento113SinSubsEmp_(nuevoTotalSueldo)
                        diferenciaISPT = impNvo.ISPT - impOri.ISPT

                        If nuevoPeriodo <> 0 Then
                            aplicarTasaAlPersonal = diferenciaISPT / nuevoPeriodo
                            proporcionISPT = montoRetroactivo * aplicarTasaAlPersonal
                            restIsptPersonal = restIsptPersonal + proporcionISPT
                        Else
                            restIsptPersonal = restIsptPersonal + 0
                        End If

                    Else
                        restIsptPersonal = restIsptPersonal + 0
                    End If

                    .Item("51B").Total = restIsptPersonal + restanteIsptNomina
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

            End With

        Catch EX As Exception : MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes withholding 51C by applying the worker's effective monthly tax rate to the Total of
    ''' PGR3. Example: SueldoDiario 300 in a 31-day month gives 9300. If ISPT is 930, the rate is
    ''' 0.1, and a PGR3 of 5000 yields 500.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim impuesto As New CLS_IMPUESTOS
        Try
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

            ' A captured 51C uses the first nonzero of Cap1, Cap2 and Cap3. If all are zero, it
            ' writes zero explicitly.
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else

                ' Unlike 51B, the salary here uses the actual number of days in the month of
                ' FechaInicial.
                Dim diasPeriodo As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim sueldo As Double = mTRABAJADOR.SueldoDiario * diasPeriodo
                ' The tax comes from CalculoReglamento113_, not the SinSubsEmp_ variant that 51B
                ' uses.
                impuesto.CalculoReglamento113_(sueldo)
                ' The rate is the average rate, ISPT over salary, not a marginal rate. It requires
                ' a nonzero salary.
                Dim tasaISPT As Double = impuesto.ISPT / sueldo
                ' PGR3 must already hold its Total when this runs.
                Dim impReglamento86 As Double = mCONCEPTOS.Item("PGR3").Total
                Dim importeISPT As Double = impReglamento86 * tasaISPT
                concepto.Total = importeISPT

            End If

        Catch EX As Exception : MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAGU takes a captured Cap1. Otherwise Total is left as it was.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPTU takes a captured Cap1. Otherwise Total is left as it was.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DPTU_DIAS_PTU_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absence days (tipo 'F') in gdtFALTAS for the worker within the cutoff
    ''' window. Each matching row counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DIASF")
                    With mPERIODO
                        Dim DiasFalta As Integer = 0

                        ' A captured value wins and is copied as is, without the six-day cap.
                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            ' When PagoVigencia is anything other than "NO", nothing is counted
                            ' and Total is left unchanged.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim filtro As String
                                Dim datasetfaltas As DataRow()
                                Dim fechaDesde, fechaHasta As Date
                                ' TipoCorteAusentismo "A" counts over the period's cutoff dates.
                                ' Any other value counts over the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fechaDesde = .FechaCorteInicial
                                    fechaHasta = .FechaCorteFinal
                                Else
                                    fechaDesde = .FechaInicial
                                    fechaHasta = .FechaFinal
                                End If

                                ' If the worker's last movement falls inside the window, counting
                                ' starts there, so days before it are excluded. A date outside the
                                ' window leaves the start unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                    fechaDesde = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The worker key has its quotes doubled so an apostrophe cannot
                                ' break the Select expression. Dates are embedded as dd/MM/yyyy
                                ' text.
                                filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='F')"
                                datasetfaltas = gdtFALTAS.Select(filtro)
                                DiasFalta = datasetfaltas.Length

                                ' For ClaveTipoNomina "1", the count is capped at 6 per period.
                                ' Example: 8 matching rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                                    DiasFalta = 6
                                End If
                                ' Both Cap1 and Total get the computed count.
                                concepto.Cap1 = DiasFalta
                                concepto.Total = DiasFalta
                            End If
                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days (tipo 'PP') from gdtAUSENTISMOSc. Unlike the other day counts,
    ''' it runs regardless of PagoVigencia and applies no six-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DPXP")
                    With mPERIODO
                        Dim DiasFalta As Integer = 0

                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            Dim filtro As String
                            Dim datasetfaltas As DataRow()
                            Dim fechaDesde, fechaHasta As Date
                            ' It shares the absence cutoff setting (TipoCorteAusentismo) with the
                            ' gdtFALTAS counts.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaDesde = .FechaCorteInicial
                                fechaHasta = .FechaCorteFinal
                            Else
                                fechaDesde = .FechaInicial
                                fechaHasta = .FechaFinal
                            End If

                            ' The window start moves to the last movement date when that date
                            ' falls inside the window.
                            If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                fechaDesde = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The key is quote-escaped and the dates are formatted dd/MM/yyyy, the
                            ' same as the other absence filters.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            datasetfaltas = gdtAUSENTISMOSc.Select(filtro)
                            DiasFalta = datasetfaltas.Length

                            ' The uncapped row count goes to both Cap1 and Total.
                            concepto.Cap1 = DiasFalta
                            concepto.Total = DiasFalta

                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows of clasificacion 'E' in gdtINCAPACIDADES, using the columns
    ''' CLAVE_TRABAJADOR and FECHA instead of the absence table's column names.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DINCAP")
                    With mPERIODO
                        Dim DiasIncapacidad As Integer = 0

                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            ' It skips counting unless PagoVigencia is "NO", leaving Total
                            ' unchanged.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim filtro As String
                                Dim datasetIncapacidades As DataRow()
                                Dim fechaDesde, fechaHasta As Date
                                ' The window is chosen by TipoCorteIncapacidades, separate from
                                ' the absence cutoff setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechaDesde = .FechaCorteInicial
                                    fechaHasta = .FechaCorteFinal
                                Else
                                    fechaDesde = .FechaInicial
                                    fechaHasta = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                    fechaDesde = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only rows with tipo 'I' and clasificacion 'E' are counted.
                                filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                datasetIncapacidades = gdtINCAPACIDADES.Select(filtro)
                                DiasIncapacidad = datasetIncapacidades.Length

                                ' The same six-day cap applies for ClaveTipoNomina "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncapacidad > 6 Then
                                    DiasIncapacidad = 6
                                End If
                                concepto.Cap1 = DiasIncapacidad
                                concepto.Total = DiasIncapacidad
                            End If
                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows of clasificacion 'M' with the same window, start adjustment and cap
    ''' as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DIASM")
                    With mPERIODO
                        Dim DiasIncapacidad As Integer = 0

                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            ' When PagoVigencia is not "NO", Total keeps its previous value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim filtro As String
                                Dim datasetIncapacidades As DataRow()
                                Dim fechaDesde, fechaHasta As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechaDesde = .FechaCorteInicial
                                    fechaHasta = .FechaCorteFinal
                                Else
                                    fechaDesde = .FechaInicial
                                    fechaHasta = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                    fechaDesde = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter differs from DINCAP only in clasificacion 'M'.
                                filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                datasetIncapacidades = gdtINCAPACIDADES.Select(filtro)
                                DiasIncapacidad = datasetIncapacidades.Length

                                ' Capped at 6 for ClaveTipoNomina "1". A captured value is not
                                ' capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncapacidad > 6 Then
                                    DiasIncapacidad = 6
                                End If
                                concepto.Cap1 = DiasIncapacidad
                                concepto.Total = DiasIncapacidad
                            End If
                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows of clasificacion 'T', following the same steps as DINCAP and DIASM.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DIAST")
                    With mPERIODO
                        Dim DiasIncapacidad As Integer = 0

                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim filtro As String
                                Dim datasetIncapacidades As DataRow()
                                Dim fechaDesde, fechaHasta As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechaDesde = .FechaCorteInicial
                                    fechaHasta = .FechaCorteFinal
                                Else
                                    fechaDesde = .FechaInicial
                                    fechaHasta = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                    fechaDesde = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter differs from the other incapacity counts only in
                                ' clasificacion 'T'.
                                filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                datasetIncapacidades = gdtINCAPACIDADES.Select(filtro)
                                DiasIncapacidad = datasetIncapacidades.Length

                                ' Capped at 6 for ClaveTipoNomina "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncapacidad > 6 Then
                                    DiasIncapacidad = 6
                                End If
                                concepto.Cap1 = DiasIncapacidad
                                concepto.Total = DiasIncapacidad

                            End If
                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS, with the same gating, window, start adjustment and cap
    ''' as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DIASO")
                    With mPERIODO
                        Dim DiasFalta As Integer = 0

                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim filtro As String
                                Dim datasetfaltas As DataRow()
                                Dim fechaDesde, fechaHasta As Date
                                ' The window comes from TipoCorteAusentismo, as in DIASF.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fechaDesde = .FechaCorteInicial
                                    fechaHasta = .FechaCorteFinal
                                Else
                                    fechaDesde = .FechaInicial
                                    fechaHasta = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                    fechaDesde = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches DIASF except for tipo 'O'.
                                filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='O')"
                                datasetfaltas = gdtFALTAS.Select(filtro)
                                DiasFalta = datasetfaltas.Length

                                ' Capped at 6 for ClaveTipoNomina "1". Both Cap1 and Total receive
                                ' the result.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                                    DiasFalta = 6
                                End If
                                concepto.Cap1 = DiasFalta
                                concepto.Total = DiasFalta
                            End If
                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'P' in gdtFALTAS, following DIASF's steps. Because the filter matches
    ''' tipo exactly, these rows stay separate from the 'PP' rows that DPXP reads from a different
    ''' table.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("DIASP")
                    With mPERIODO
                        Dim DiasFalta As Integer = 0

                        If concepto.Capturado Then
                            concepto.Total = concepto.Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim filtro As String
                                Dim datasetfaltas As DataRow()
                                Dim fechaDesde, fechaHasta As Date
                                ' The window comes from TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fechaDesde = .FechaCorteInicial
                                    fechaHasta = .FechaCorteFinal
                                Else
                                    fechaDesde = .FechaInicial
                                    fechaHasta = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fechaDesde And mTRABAJADOR.FechaUltimoMov <= fechaHasta Then
                                    fechaDesde = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches DIASF except for tipo 'P'.
                                filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaHasta, "dd/MM/yyyy") & "') and (tipo ='P')"
                                datasetfaltas = gdtFALTAS.Select(filtro)
                                DiasFalta = datasetfaltas.Length

                                ' Capped at 6 for ClaveTipoNomina "1". A captured value bypasses
                                ' the cap.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                                    DiasFalta = 6
                                End If
                                concepto.Cap1 = DiasFalta
                                concepto.Total = DiasFalta
                            End If
                        End If

                    End With
                End With
            End With
        Catch EX As Exception : MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + EX.Message)
        End Try
    End Function

End Class
