' Computes the earnings concepts of a payroll run for one worker: ordinary salary, fees and their
' VAT, seventh day, absence and incapacity deductions, paid leaves, adjustments, commissions and
' extra rooms. Each public function takes the same six arguments and writes its result into
' entries of mCONCEPTOS keyed by concept code instead of returning a value, ending by setting
' Exento to zero and Gravado to the full Total. Most follow one scheme: a captured Cap1 is a
' quantity valued at SueldoDiario, a captured Cap2 is a direct amount, and otherwise the amount is
' zero; when not captured, the quantity comes from a day-count concept such as DVIG, SEPD or DIASF
' and is copied back into Cap1. The functions share state through those counter entries and the
' global gPARAMS02, so order matters: p_01_Sueldo assigns DNOM in its captured path and
' p_02_SeptimoDia then adds to it. Exceptions are caught per function and shown in a message box,
' leaving the concept as far as it had been updated.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO
    Private OPERACION As String

#Region " DEVENGADOS "

#Region " SUELDOS (01 - 9 ) "

    ''' <summary>
    ''' Sets concept 01, the ordinary salary. A captured Cap1 is a day count valued at SueldoDiario
    ''' and also copied into DNOM; a captured Cap2 is taken as the amount. Without capture the days
    ''' come from DVIG. If MovimientoEnPeriodoActual reports a movement between the period dates,
    ''' those days are split between the current SueldoDiario and SalarioAnterior. Only mTRABAJADOR,
    ''' mPERIODO and mCONCEPTOS are read here; the remaining arguments complete the signature common
    ''' to every function in this file.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                    ' -------------------------------------------------------------------------------------------------------
                    ' ( 01 ) SUELDO ( ORDINARIO )
                    ' -------------------------------------------------------------------------------------------------------
                    ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                    If .Item("01").Capturado Then
                        ' Si el Sueldo se Capturo'
                        ' ------------------------------------------------------------------------------------------------
                        If .Item("01").Cap1 <> 0 Then
                            ' ---------------------------------------------------------------------------------
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' Example: Cap1 = 6 days and SueldoDiario = 500 give DNOM = 6 and
                            ' Total = 3000. DNOM is assigned here, not accumulated.
                            ' p_02_SeptimoDia later adds its captured days on top, so it has to
                            ' run after this function for DNOM to hold both.
                            .Item("01").Total = CDbl(mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            ' ---------------------------------------------------------------------------------
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' ---------------------------------------------------------------------------------
                            .Item("01").Total = .Item("01").Cap2
                            ' ---------------------------------------------------------------------------------
                        Else
                            ' ---------------------------------------------------------------------------------
                            .Item("01").Total = 0
                            ' ---------------------------------------------------------------------------------
                        End If
                    Else
                        ' Sueldo Ordinario por Defaul ( Flujo Normal )
                        ' ------------------------------------------------------------------------------------------------
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' ---------------------------------------------------------------------------------
                            .Item("01").Cap1 = .Item("DVIG").Total  ' Si no se paga la Vigencia solo los Dias laborados
                            ' ---------------------------------------------------------------------------------
                        Else
                            ' ---------------------------------------------------------------------------------
                            .Item("01").Cap1 = .Item("DVIG").Total  ' Si se paga la Vigencia solo los Dias Normales
                            ' ---------------------------------------------------------------------------------
                        End If

                        ' Si hubo Movimiento en el Periodo Actual Calculamos los Sueldos
                        ' ------------------------------------------------------------------------------------------------
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            ' Number of days to move off the current salary when the period rule
                            ' below applies. It stays 0 in every other case, so the split then
                            ' uses DiasMovimiento as it stands.
                            Dim vCAMBIODIAS As Integer = 0
                            ' ---------------------------------------------------------------------------------

                            ' Si Hubo Cambio de Sueldo dentro del Periodo de Pago
                            ' --------------------------------------------------------------------------------------
                            Dim vSUELDOCAMBIADO As Double
                            ' vSUELDOCAMBIADO values the days under the current SueldoDiario and
                            ' vSUELDONOCAMBIADO values the remaining DVIG days under
                            ' SalarioAnterior. Both are Double, so fractional daily rates carry
                            ' through to the Total.
                            Dim vSUELDONOCAMBIADO As Double

                            ' Si es Periodo Quincenal de 16 dias, Factor del Trabajador es "C", se paga a Confianza
                            ' y es Fin de Mes, se descuenta 1 dia
                            ' -----------------------------------------------------------------------------------
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                ' One day is taken from the current-salary days. The old-salary
                                ' term subtracts the same reduced count from DVIG, so that day is
                                ' valued at SalarioAnterior instead and the total day count stays
                                ' equal to DVIG.
                                vCAMBIODIAS = 1
                            End If

                            ' Example: SueldoDiario 600, DiasMovimiento 5 and vCAMBIODIAS 0 give 5
                            ' × 600 = 3000 at the new rate.
                            vSUELDOCAMBIADO = (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - vCAMBIODIAS))
                            ' With DVIG 15 and SalarioAnterior 500, the old rate covers 15 − 5 =
                            ' 10 days, giving 5000. If DiasMovimiento exceeded DVIG, this term
                            ' would become negative.
                            vSUELDONOCAMBIADO = (mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - vCAMBIODIAS)))
                            ' Example total: 3000 + 5000 = 8000. In the 16-day case with DVIG 16,
                            ' DiasMovimiento 5 and vCAMBIODIAS 1, the split becomes 4 × 600 + 12 ×
                            ' 500 = 8400.
                            .Item("01").Total = vSUELDOCAMBIADO + vSUELDONOCAMBIADO

                        Else

                            ' No movement in the period: all DVIG days, already copied into Cap1
                            ' above, are paid at SueldoDiario. For example, 15 × 500 = 7500.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ' ---------------------------------------------------------------------------------
                        End If
                    End If


                    ' The salary is treated as fully taxable. Exento is forced to zero, so Gravado
                    ' equals Total, including when Total is zero.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = (.Item("01").Total - .Item("01").Exento)
                End With
            End With
        Catch vError As Exception
            ' Any exception raised in the block is shown to the user and swallowed. The function
            ' then ends normally, leaving concept 01 with whatever had been assigned before the
            ' failure.
            MessageBox.Show("p_01_SUELDO_ : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 01A, fees. Only a captured Cap1 is used, as the amount itself; when the concept
    ''' was not captured, Total keeps the value it already had in the collection.
    ''' p_01B_IVAHonorarios reads this concept's Cap1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ------------------------------------------------------------
            With mTRABAJADOR

                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 01A ) HONORARIOS
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                With mCONCEPTOS
                    If .Item("01A").Capturado Then
                        ' Cap1 holds a money amount here, not a day count, so no SueldoDiario
                        ' factor is applied.
                        .Item("01A").Total = .Item("01A").Cap1
                    End If
                    ' Fees get the same fully taxable treatment, with Gravado equal to Total.
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = (.Item("01A").Total - .Item("01A").Exento)
                End With
            End With
        Catch vError As Exception
            ' Errors are reported under this function's own name and do not stop the caller.
            MessageBox.Show("p_01A_Honorarios : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 01B, the VAT on fees. A captured Cap1 overrides the computed amount. Otherwise
    ''' the amount is derived from concept 01A's Cap1, so 01A must already hold its captured value
    ''' when this runs.
    ''' </summary>
    Public Function p_01B_IVAHonorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ------------------------------------------------------------
            With mCONCEPTOS
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 01B ) IVA HONORARIOS
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Item("01B").Capturado Then
                    ' The captured figure is taken as the VAT amount, not as a rate.
                    .Item("01B").Total = .Item("01B").Cap1
                Else
                    ' Applies 16% to the fee captured in 01A: a 01A Cap1 of 10000 gives 1600. Cap1
                    ' of 01A is read, not its Total.
                    .Item("01B").Total = .Item("01A").Cap1 * 0.16 ' % de IVA
                End If
                ' VAT is recorded with no exempt part.
                .Item("01B").Exento = 0
                .Item("01B").Gravado = (.Item("01B").Total - .Item("01B").Exento)

            End With
        Catch vError As Exception
            MessageBox.Show("p_01B_IVAHonorarios : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02, the seventh day. A captured Cap1 is a day count paid at SueldoDiario; it is
    ''' also added to DNOM and stored in SEPD. A captured Cap2 is a direct amount. Without capture
    ''' the days come from SEPD, using its Cap1 or its Total depending on gPARAMS02.PagoVigencia.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            ' ( 02 ) SEPTIMO DIA
            ' SEPD = Dias de Septimo Dia
            ' DNOM = Dias de Pago del Periodo
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02 ) SEPTIMO DIA
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 = 1 day at SueldoDiario 500 gives 500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' This adds to the days p_01_Sueldo left in DNOM: 6 salary days plus 1
                        ' seventh day leave DNOM at 7. Calling this function twice in one
                        ' calculation would add the days twice.
                        mCONCEPTOS("DNOM").Total += .Cap1      ' ( CLAVE 02 ) Septimo Dia, Acumula a Días Pagados
                        ' SEPD is overwritten, so anything reading SEPD.Total afterwards sees the
                        ' captured days.
                        mCONCEPTOS("SEPD").Total = .Cap1       ' ( CLAVE 02 ) Septimo Dia, Días de Septimo Dia

                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        ' A direct amount leaves both DNOM and SEPD untouched.
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        ' Captured with both fields zero means no seventh-day pay.
                        .Total = 0
                        ' ..........................................................................................
                    End If

                Else
                    ' Only the exact string NO selects SEPD.Cap1; any other value, including a
                    ' lowercase no, uses SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' The chosen day count is written to Cap1 first, so the stored quantity
                    ' matches the amount. For example, 2 days at 450 give 900.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' mCONCEPTOS("02") is the same item as the With target, so these lines set Exento
                ' to zero and make Gravado equal Total, as in the other concepts.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = (mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02_SeptimoDia : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02A, unjustified absences, as a deduction. In the captured path, Cap1 days are
    ''' stored in DIASF and valued negatively at SueldoDiario, or Cap2 is used as a direct amount,
    ''' and the sign check leaves the Total zero or negative. Without capture, DIASF supplies the
    ''' days.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02A")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02A ) FALTAS INJUSTIFICADAS
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' The day counter is set to the captured quantity so it agrees with Cap1.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Example: 2 days at SueldoDiario 500 give −1000.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then

                        ' Cap2 is a direct amount and may be entered with either sign; the check
                        ' below makes it negative.
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                    ' Sign normalization: a positive amount such as 800 becomes −800, while a
                    ' negative or zero amount is kept as is.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Without capture, the days come from DIASF and are copied into Cap1. For
                    ' example, 3 days at 400 give −1200.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                ' The deduction is recorded with no exempt part, so Gravado is the same negative
                ' Total.
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch vError As Exception
            ' Any exception is reported and swallowed, leaving 02A as far as it had been updated.
            MessageBox.Show("p_02A_FaltaInjust : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02B, the incapacity deduction labelled EG. It follows the same scheme as 02A
    ''' but uses DINCAP as its day counter.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                ' ---------------------------------------------------------------------------------------------------
                ' -INCAP. EG
                ' DINCAP = Total de Días Pagados por la Empresa por el Seguro de IMSS
                ' ---------------------------------------------------------------------------------------------------
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' The captured day count replaces DINCAP, keeping the counter in step with
                        ' Cap1.
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' Example: 4 days at 350 give −1400.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        ' A direct amount does not touch DINCAP.
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                    ' Any positive captured amount is turned negative; for example, 500 becomes
                    ' −500.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Uncaptured: DINCAP days are copied to Cap1 and valued negatively.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ' ---------------------------------------------------------------------------------------------------
                .Exento = 0
                ' Gravado follows Total, with Exento fixed at zero.
                .Gravado = (.Total - .Exento)
            End With
        Catch vError As Exception
            MessageBox.Show("p_02B_IncapEG : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02C, the maternity incapacity deduction. It follows the 02A scheme with DIASM
    ''' as its day counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' -INCAP. MATERNIDAD

            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02C")
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' DIASM takes the captured days, so the counter and Cap1 agree.
                        mCONCEPTOS("DIASM").Total = .Cap1
                        ' Example: 7 days at 500 give −3500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else

                        .Total = 0
                        ' ..........................................................................................
                    End If
                    ' Same sign normalization as 02A: only positive totals are flipped.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Uncaptured days are read from DIASM and recorded in Cap1.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch vError As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02D, the work-risk incapacity deduction. It follows the 02A scheme with DIAST
    ''' as its day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            ' -INCAP. RIESGO DE TRABAJO
            ' DIAST = Total de Días Pagados por el IMSS por Incap. RT
            ' ---------------------------------------------------------------------------------------------------

            With mCONCEPTOS("02D")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02D ) INCAP. RIESGO DE TRABAJO
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' The captured days are written to DIAST before being valued.
                        mCONCEPTOS("DIAST").Total = .Cap1
                        ' Example: 3 days at 600 give −1800.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                    ' Positive captured amounts become negative; zero stays zero.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Uncaptured: DIAST days drive both Cap1 and the negative Total.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch vError As Exception
            MessageBox.Show("p_02D_IncapRT : " & vError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 02E, solidarity leave, as a deduction. It follows the 02A scheme with DIASO as
    ''' its day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02E")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02E ) PERMISO SOLIDARIO
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' DIASO is overwritten with the captured day count.
                        mCONCEPTOS("DIASO").Total = .Cap1
                        ' Example: 1 day at 500 gives −500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                    ' Forces a captured positive amount negative.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Uncaptured: DIASO days are copied to Cap1 and deducted.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & vError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 02F, unpaid leave, as a deduction. It follows the 02A scheme with DIASP as its
    ''' day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02F")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02F ) PERMISO SIN SUELDO
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' DIASP is overwritten with the captured day count.
                        mCONCEPTOS("DIASP").Total = .Cap1
                        ' Example: 2 days at 450 give −900.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                    ' Forces a captured positive amount negative.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Uncaptured: DIASP days are copied to Cap1 and deducted.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02G, lateness, as a deduction that can combine days, hours and minutes in one
    ''' capture. An hour is valued at SueldoDiario / 8 and a minute at SueldoDiario / 480, so an
    ''' eight-hour day is built into the rates. Unlike the other deductions, all three captured
    ''' fields are added together rather than chosen by priority. The sign comes only from the −1
    ''' factors.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02G")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02G ) RETARDOS
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                Dim vDIAS As Double, vHORAS As Double, vMINUTOS As Double
                If .Capturado Then
                    ' ..........................................................................................
                    ' --- ACUMULAMOS LA CAPTURA
                    ' --- DIAS / HORAS / MINUTO
                    ' ..........................................................................................
                    mCONCEPTOS("DIASR").Total = 0
                    ' DIASR is cleared just above, so a capture replaces any day count held there.
                    ' The three parts start at zero, so fields left at zero add nothing.
                    vDIAS = 0 : vHORAS = 0 : vMINUTOS = 0
                    If .Cap1 <> 0 Then
                        ' Whole days are valued like the other absences; for example, 1 day at 480
                        ' gives −480.
                        vDIAS = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If .Cap2 <> 0 Then
                        ' Example: SueldoDiario 480 makes an hour worth 60, so Cap2 = 2 gives
                        ' −120.
                        vHORAS = .Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                    End If
                    If .Cap3 <> 0 Then
                        ' At the same rate a minute is worth 1, so Cap3 = 30 gives −30.
                        vMINUTOS = .Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60) * -1
                    End If
                    ' Sum of the parts for the example: 0 − 120 − 30 = −150.
                    .Total = vDIAS + vHORAS + vMINUTOS
                Else
                    ' Uncaptured: DIASR supplies whole days only, which are copied to Cap1 and
                    ' valued negatively.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02G_Retardos : " & vError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 02H, suspension. Captured fields are checked in the order Cap1, Cap2, Cap3, and
    ''' the first nonzero one is used. Only Cap1 is converted: it is treated as days, valued
    ''' negatively at SueldoDiario and stored in DIASS. Cap2 or Cap3 becomes the Total as entered,
    ''' with no hour or minute rate and no sign change.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02H")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02H ) SUSPENDIDO
                '   ( Cap1 = Dias / Cap2 = Horas / Cap3 = Minutos del día )
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' DIASS takes the captured days only when Cap1 is used.
                        mCONCEPTOS("DIASS").Total = .Cap1
                        ' Example: 2 days at 500 give −1000.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        ' Taken as entered, so a positive value stays positive.
                        .Total = .Cap2
                        ' ..........................................................................................
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                Else
                    ' Uncaptured: the DIASS days are copied to Cap1 and deducted at the daily
                    ' salary.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02H_Suspendido : " & vError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 02I, paid leave. Unlike the absence concepts, its amounts are positive. Days
    ''' from Cap1 or DIASC are valued at SueldoDiario without a sign flip, and a captured Cap2 is a
    ''' direct amount.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02I")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02I ) PERMISO CON SUELDO
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' Captured days are stored in DIASC and valued at the daily salary.
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' Example: 2 days at 500 give 1000.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                Else
                    ' Uncaptured: DIASC days are copied to Cap1 and paid.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch vError As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02P, paternity leave, as a positive amount. It follows the 02I scheme with DPXP
    ''' as its day counter.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02P")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02P ) PERMISO PATERNIDAD
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' DPXP is overwritten with the captured day count.
                        mCONCEPTOS("DPXP").Total = .Cap1
                        ' Example: 5 days at 500 give 2500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' ..........................................................................................
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        ' ..........................................................................................
                        ' ..........................................................................................
                    Else
                        .Total = 0
                        ' ..........................................................................................
                    End If
                Else
                    ' Uncaptured: DPXP days are copied to Cap1 and paid at SueldoDiario.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & vError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 02Q, an adjustment for hours pending payment, as a positive amount. When
    ''' captured, the three fields are added: Cap2 hours at SueldoDiario / 8, Cap3 minutes at
    ''' SueldoDiario / 480, and Cap1 as it stands. Without capture nothing is assigned, so Total
    ''' keeps its prior value.
    ''' </summary>
    Public Function p_02Q_Ajuste_Horas_Pendiente_Pago(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02Q")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02Q ) AJUSTE POR HORAS PENDIENTES DE PAGO
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                Dim vDIAS As Double, vHORAS As Double, vMINUTOS As Double
                If .Capturado Then
                    ' ..........................................................................................
                    ' --- ACUMULAMOS LA CAPTURA
                    ' --- DIAS / HORAS / MINUTO
                    ' ..........................................................................................
                    vDIAS = 0 : vHORAS = 0 : vMINUTOS = 0
                    If .Cap1 <> 0 Then
                        ' vDIAS takes Cap1 unchanged, with no SueldoDiario factor applied.
                        vDIAS = .Cap1
                    End If
                    If .Cap2 <> 0 Then
                        ' Example: SueldoDiario 400 makes an hour worth 50, so Cap2 = 3 adds 150.
                        vHORAS = .Cap2 * (mTRABAJADOR.SueldoDiario / 8)
                    End If
                    If .Cap3 <> 0 Then
                        ' A minute is then 400 / 480 ≈ 0.833, so Cap3 = 15 adds 12.5.
                        vMINUTOS = .Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60)
                    End If
                    ' With Cap1 = 0, the Total is 150 + 12.5 = 162.5.
                    .Total = vDIAS + vHORAS + vMINUTOS
                    ' -----------------------------------------------------------------------------
                End If

                ' Exento and Gravado are refreshed even when the concept was not captured, so
                ' Gravado mirrors whatever Total already held.
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02Q_Ajuste_Horas_Pendiente_Pago : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 02R, an absence adjustment, as a positive amount: captured Cap1 days at
    ''' SueldoDiario, otherwise a captured Cap2 amount. Without capture, Total is left as it was,
    ''' and no day counter is read or written.
    ''' </summary>
    Public Function p_02R_Ajuste_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ---------------------------------------------------------------------------------------------------
            With mCONCEPTOS("02R")
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                ' -------------------------------------------------------------------------------------------------------
                ' ( 02R ) AJUSTE POR FALTAS
                ' -------------------------------------------------------------------------------------------------------
                ' `````````````````````````````````````````````````````````````````````````````````````````````````````
                If .Capturado Then
                    ' ..........................................................................................
                    If .Cap1 <> 0 Then
                        ' Example: 1 day at 500 adds 500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 is used only when Cap1 is zero.
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' -----------------------------------------------------------------------------
                End If

                ' Gravado takes the full Total whether or not the concept was captured.
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With

        Catch vError As Exception
            MessageBox.Show("p_02R_Ajuste_Faltas : " & vError.Message)
        End Try
    End Function
#End Region

#Region " OTROS PAGOS ( 03 - 09 ) "


    ''' <summary>
    ''' Sets concept 03, commissions. A captured Cap1 is the amount; otherwise Total stays as
    ''' already held. Commissions are fully taxable here.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' ---------------------------------------------------------------------------------------------------
                ' ( 03 ) COMISIONES
                ' ---------------------------------------------------------------------------------------------------
                If .Item("03").Capturado Then .Item("03").Total = .Item("03").Cap1

                ' With no exempt part, Gravado equals Total.
                .Item("03").Exento = 0
                .Item("03").Gravado = (.Item("03").Total - .Item("03").Exento)

            End With
        Catch vError As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & vError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 04, extra rooms, after resetting Total to zero. A captured Cap1 is a count
    ''' priced at gPARAMS02.CuartosExtras, and a captured Cap2 is a direct amount. Without capture,
    ''' CLS_CALCULO.CalculoCuartosExtras is queried with the company and worker keys, the period
    ''' dates, the same price and the form key. The first returned row then supplies the count and
    ''' the cost.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' This New DataTable is replaced by the query result on the uncaptured path and is not
            ' read on the captured one.
            Dim dt_cuartos As New DataTable
            ' Both counters start at zero, so a result with no rows yields a count and a total of
            ' zero.
            Dim total_cuartos As Double = 0
            Dim cantidad_cuartos As Integer = 0
            ' The leading dots inside resolve to mCONCEPTOS, the innermost With target;
            ' mTRABAJADOR and mPERIODO are used by name.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' -------------------------------------------------------------------------------------------------------

                        .Item("04").Total = 0
                        If .Item("04").Capturado Then
                            ' Example: Cap1 = 3 rooms at a configured price of 250 gives 750.
                            If .Item("04").Cap1 <> 0 Then
                                ' Entonces se capturaron los Cuartos Extras
                                ' ---------------------------------------------------------------------------------
                                .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                                ' ---------------------------------------------------------------------------------
                            Else
                                ' Cap2 is checked only when Cap1 is zero, so a count takes
                                ' priority over an entered amount.
                                If .Item("04").Cap2 <> 0 Then
                                    ' Entonces se capturo directamente el total a pagar por Cuartos Extras
                                    ' ---------------------------------------------------------------------------------
                                    .Item("04").Total = .Item("04").Cap2
                                    ' ---------------------------------------------------------------------------------
                                Else
                                    ' ---------------------------------------------------------------------------------
                                    .Item("04").Total = 0
                                    ' ---------------------------------------------------------------------------------
                                End If
                            End If
                        Else
                            ' Efectuamos el Calculo
                            ' ---------------------------------------------------------------------------------
                            dt_cuartos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), _
                                                                      mTRABAJADOR.Clave.Trim(), _
                                                                      mPERIODO.FechaInicial, _
                                                                      mPERIODO.FechaFinal, _
                                                                      gPARAMS02.CuartosExtras, _
                                                                      gPARAMS02.ClaveFormulario.ToUpper().Trim())
                            ' If the query returns Nothing, Cap1 is left alone and Total keeps the
                            ' zero set at the start.
                            If dt_cuartos IsNot Nothing Then
                                ' With zero rows, the counters stay at 0, so Cap1 and Total are
                                ' both set to 0 below. When several rows come back, only the first
                                ' is read.
                                If dt_cuartos.Rows.Count > 0 Then
                                    Dim dr As DataRow = dt_cuartos.Rows(0)
                                    ' A DBNull column falls back to 0. IIf evaluates both branches
                                    ' and returns Object, which is converted to Double or Integer
                                    ' on assignment.
                                    total_cuartos = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                                    cantidad_cuartos = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                                End If
                                ' Cap1 records the computed count, so the stored quantity matches
                                ' the amount, as on the captured path.
                                .Item("04").Cap1 = cantidad_cuartos
                                .Item("04").Total = total_cuartos
                            End If
                        End If
                        ' -------------------------------------------------------------------------------------------------------
                        .Item("04").Exento = 0
                        ' Extra rooms are fully taxable, so Gravado equals Total.
                        .Item("04").Gravado = (.Item("04").Total - .Item("04").Exento)
                    End With
                End With
            End With
        Catch vError As Exception
            ' Any exception, whether from the query call or the row reads, is shown and swallowed
            ' as in the other concept functions.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & vError.Message)
        End Try
    End Function

#End Region

#End Region
End Class
