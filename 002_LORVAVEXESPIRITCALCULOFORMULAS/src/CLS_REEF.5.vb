' Computes the withholding concepts 51 and 51A, their inputs IMP1, CRED, SUBS and SUBN, and the
' adjustment concepts 51B, 51C and 51D for one worker in one payroll period. The 51 routines read
' day counts and the PGR1 base from the period's concept collection and, where given,
' month-to-date AcumuladoMensual values from a second collection. They look up bracket rows with
' the CLS_TABLAS_IMPUESTOS lookups and write their results back into each concept's Total. Results
' travel only through those shared collections, because the Functions return no value. A captured
' concept overrides its computed Total, either with Cap1 alone or with the first nonzero of Cap1,
' Cap2 and Cap3. Any exception is shown in a MessageBox and is not rethrown.
Imports LORVAVEX.ESPIRIT.CONEXION
#Region "Imports"

Imports LORVAVEX.ESPIRIT.BD
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


#End Region

Partial Public Class CLS_REEF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works month to date. The PGR1 base is projected to a full month of F_DIAS_PROYECTA_ days,
    ''' taxed with the bracket row, scaled back to the elapsed days and reduced by what was already
    ''' withheld this month, so each period carries only the increment. At month end (IsMesFin)
    ''' there is no projection, and the month's real total is taxed directly. The net IMP1 − (SUBS +
    ''' CRED) becomes 51 when positive or 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim F_ISRD_ As Double
        Dim F_ISR_ As Double
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim T_0_17_F_ As Double
        Dim F_ANTERIORES_MES_ As Double
        Dim F_ACTUAL_ As Double
        Dim F_DIAS_PROYECTA_ As Double
        Dim F_DIAS_ As Double
        Dim F_DIAS_ACUM_ As Double
        Dim F_DIASA_ As Double
        Dim F_ISRA_ As Double
        Dim DT_TABLA_ISRA_ As DataTable
        Dim F_PERCEPCIONES_ As Double
        Dim F_IMPUESTO_ As Double
        Dim F_IMPUESTOA_ As Double
        Dim F_SUBSIDIO_ As Double
        Dim F_CREDITO_ As Double
        Dim F_PERCEPCIONES8_ As Double
        Dim oTABLA_ISR_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_SUBSIDIO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_CREDITO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO
        Dim F_ISR19A_ As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES
            ' F_DIAS_PROYECTA_ is the length of the projected month. It is the divisor and
            ' multiplier of every projection below, so it must be nonzero.
            F_DIAS_PROYECTA_ = gPARAMS02.DiasProyecta

            ' Days in this period are summed from five day concepts. F_DIAS_ACUM_ adds only DVIG,
            ' DPEND and DVAC for earlier periods, so DIASC and SEPD count for the current period
            ' but not for the accumulated days.
            F_DIAS_ = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DPEND").Total + _
                    oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + _
                    oCONCEPTOS.Item("SEPD").Total
            F_DIAS_ACUM_ = oANUALES.Item("DVIG").AcumuladoMensual + _
                        oANUALES.Item("DPEND").AcumuladoMensual + _
                        oANUALES.Item("DVAC").AcumuladoMensual

            ' F_DIASA_ is the number of days elapsed in the month including this period. It
            ' prorates both the projected base and the projected tax.
            F_DIASA_ = F_DIAS_ + F_DIAS_ACUM_

            '---------------------------------------------------------------------------------------------------------
            'ISR POR AGUINALDO 
            '---------------------------------------------------------------------------------------------------------
            If oCONCEPTOS.Item("PGR1").Total > 0 Then
                ' At month end the base is the real month total: accumulated PGR1 plus this
                ' period. Otherwise the total so far is scaled to a full month. With 3000
                ' accumulated, 2000 now, F_DIASA_ = 15 and 30.4 projected days, the base is 5000 /
                ' 15 × 30.4 ≈ 10133.33. IIf evaluates both arguments, so the division runs even
                ' when F_DIAS_ is 0; in Double arithmetic that yields Infinity or NaN rather than
                ' an exception, and the 0 argument is returned.
                If oPERIODO.IsMesFin Then
                    F_PERCEPCIONES8_ = IIf(F_DIAS_ > 0, oANUALES.Item("PGR1").AcumuladoMensual + _
                                        oCONCEPTOS.Item("PGR1").Total, 0)
                Else
                    F_PERCEPCIONES8_ = IIf(F_DIAS_ > 0, (oANUALES.Item("PGR1").AcumuladoMensual + _
                                        oCONCEPTOS.Item("PGR1").Total) / F_DIASA_ * F_DIAS_PROYECTA_, 0)
                End If
                ' A nonzero capture replaces both PGR1's Total and the base, and the captured
                ' amount is used as it is, with no accumulation or projection. Unlike IMP1 below,
                ' this check does not look at Capturado.
                If oCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                    F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap2
                    F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap3
                    F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total

                End If
                ' All rows are looked up with the same base. Only the tax row's LimiteInferior,
                ' CuotaFija and Excedente and the credit row's CuotaFija feed the results here.
                oTABLA_ISR_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(F_PERCEPCIONES8_)
                oTABLA_SUBSIDIO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(F_PERCEPCIONES8_)
                oTABLA_CREDITO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(F_PERCEPCIONES8_)

                F_PERCEPCIONES_ = oTABLA_ISR_DIARIO_.LimiteInferior
                F_IMPUESTO_ = oTABLA_ISR_DIARIO_.CuotaFija
                F_IMPUESTOA_ = oTABLA_ISR_DIARIO_.Excedente / 100
                ' The bracket formula is tax = (base − LimiteInferior) × Excedente/100 +
                ' CuotaFija. For example, a base of 10000 in a row with limit 8000, rate 20 and
                ' fixed fee 500 gives 2000 × 0.20 + 500 = 900.
                F_ISRD_ = (F_PERCEPCIONES8_ - F_PERCEPCIONES_) * F_IMPUESTOA_ + F_IMPUESTO_

                ' Subtracting accumulated IMP1 leaves only what this period still owes. Off month
                ' end the projected tax is first scaled back to the elapsed days: 900 / 30.4 × 15
                ' ≈ 444.08, less 300 already withheld, gives 144.08. A negative result is kept and
                ' flows into 51A.
                If oPERIODO.IsMesFin Then
                    F_ISRD_ = F_ISRD_ - oANUALES.Item("IMP1").AcumuladoMensual
                Else
                    F_ISRD_ = F_ISRD_ / F_DIAS_PROYECTA_ * F_DIASA_
                    F_ISRD_ = F_ISRD_ - oANUALES.Item("IMP1").AcumuladoMensual
                End If
                oCONCEPTOS.Item("IMP1").Total = F_ISRD_
                ' The computed IMP1 is written first, so it survives unless the concept is flagged
                ' Capturado and one of its caps is nonzero.
                If oCONCEPTOS.Item("IMP1").Capturado Then
                    If oCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                    ElseIf oCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap2
                    ElseIf oCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                ' SUBS is zero on both branches of this routine, so the net below is in effect
                ' IMP1 − CRED.
                oCONCEPTOS.Item("SUBS").Total = 0

                ' The credit comes from CuotaFija alone, with no excess part. At month end, the
                ' month's credit less the CRED already given is this period's credit.
                F_CREDITO_ = oTABLA_CREDITO_DIARIO_.CuotaFija
                If oPERIODO.IsMesFin Then
                    F_CREDITO_ = F_CREDITO_ - oANUALES.Item("CRED").AcumuladoMensual
                Else
                    ' Outside month end the credit is scaled to elapsed days before subtracting
                    ' accumulated CRED.
                    F_CREDITO_ = F_CREDITO_ / F_DIAS_PROYECTA_ * F_DIASA_
                    F_CREDITO_ = F_CREDITO_ - oANUALES.Item("CRED").AcumuladoMensual
                End If
                oCONCEPTOS.Item("CRED").Total = F_CREDITO_
                ' CRED's caps override whenever one is nonzero, without checking Capturado, as
                ' with PGR1.
                If oCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                ElseIf oCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap2
                ElseIf oCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap3
                End If
            Else
                ' With no PGR1 in this period all three components are zeroed, so the net is 0 and
                ' the outputs are handled as described at the net calculation.
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If

            ' Net withholding. A positive net goes to 51 with 51A cleared, and a negative net goes
            ' to 51A with 51 cleared. At exactly zero neither is written, so both keep whatever
            ' Total they already had.
            F_ISR19A_ = oCONCEPTOS.Item("IMP1").Total - _
                        (oCONCEPTOS.Item("SUBS").Total + oCONCEPTOS.Item("CRED").Total)
            If F_ISR19A_ > 0 Then
                oCONCEPTOS.Item("51").Total = F_ISR19A_
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf F_ISR19A_ < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = F_ISR19A_
            End If

            ' At month end a negative 51A is prorated by accumulated DVIG plus this period's days
            ' over F_DIAS_PROYECTA_: −200 × (10 + 5) / 30.4 ≈ −98.68. This And does not
            ' short-circuit, so both operands are evaluated. 51 is cleared again if the prorated
            ' 51A is nonzero.
            If oPERIODO.IsMesFin And oCONCEPTOS.Item("51A").Total < 0 Then
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Total / F_DIAS_PROYECTA_ * _
                            (oANUALES.Item("DVIG").AcumuladoMensual + F_DIAS_)
                If oCONCEPTOS.Item("51A").Total <> 0 Then
                    oCONCEPTOS.Item("51").Total = 0
                End If
            End If

            ' Captured overrides run after all computation, so they win. A captured 51 clears 51A
            ' even when all its caps are zero. 51A is processed last, so if both are captured 51A
            ' keeps its value and 51 ends at zero.
            If oCONCEPTOS.Item("51").Capturado Then
                oCONCEPTOS.Item("51A").Total = 0
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
            End If

            If oCONCEPTOS.Item("51A").Capturado Then
                oCONCEPTOS.Item("51").Total = 0
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The worker's Clave in the message identifies whose calculation failed. oTRABAJADOR
            ' is the first assignment in the Try, so it is set before any concept lookup can
            ' throw.
            MessageBox.Show("d_51_ISR_ (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects per period. The PGR1 amount is assumed to repeat in every remaining period of the
    ''' month, and the month's tax and credit are computed on that projected total, less what was
    ''' already withheld. The remainder is spread evenly over the remaining periods. Unlike
    ''' d_51_ISPT_, SUBS is not part of the net here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim F_ISRA_ As Double
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim F_IMPUESTO_ As Double
        Dim F_TOTAL_ As Double
        Dim oTABLA_ISR_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_SUBSIDIO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_CREDITO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO
        Dim F_DIAS_PENDIENTES_ As Integer
        Dim F_PERCEPCIONES8_ As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Dim F_LIMITE_INFERIOR_ As Double
        Dim F_FACTOR_ As Double
        Dim F_CUOTAFIJA_ As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES

            ' Counts the remaining periods including this one: SecuenciasMes = 4 and
            ' SecuenciaActual = 2 give 3. The floor of 1 keeps the divisions at the end of the
            ' PGR1 branch from dividing by zero when the current sequence runs past the month's
            ' count.
            F_DIAS_PENDIENTES_ = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            If F_DIAS_PENDIENTES_ <= 0 Then
                F_DIAS_PENDIENTES_ = 1
            End If

            ' A captured PGR1 uses Cap1 only, as the whole month's base, without multiplying by
            ' the remaining periods. Otherwise, for example, 2500 now × 3 remaining + 2500
            ' accumulated = 10000.
            If oCONCEPTOS.Item("PGR1").Capturado Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total

            Else
                F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total * F_DIAS_PENDIENTES_ _
                                    + oANUALES.Item("PGR1").AcumuladoMensual
            End If
            ' This is tested after the capture step, so a captured Cap1 of 0 sends the routine to
            ' the zeroing branch.
            If oCONCEPTOS.Item("PGR1").Total > 0 Then
                oTABLA_ISR_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(F_PERCEPCIONES8_)
                oTABLA_SUBSIDIO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(F_PERCEPCIONES8_)
                oTABLA_CREDITO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(F_PERCEPCIONES8_)
                ' A captured IMP1 or CRED takes Cap1 as the month's remaining amount. That amount
                ' is still divided by the remaining periods below.
                If oCONCEPTOS.Item("IMP1").Capturado Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                Else
                    F_LIMITE_INFERIOR_ = oTABLA_ISR_DIARIO_.LimiteInferior
                    F_IMPUESTO_ = oTABLA_ISR_DIARIO_.CuotaFija
                    F_FACTOR_ = oTABLA_ISR_DIARIO_.Excedente / 100
                    F_ISRA_ = (F_PERCEPCIONES8_ - F_LIMITE_INFERIOR_) * F_FACTOR_ + F_IMPUESTO_
                    oCONCEPTOS.Item("IMP1").Total = F_ISRA_ - oANUALES.Item("IMP1").AcumuladoMensual

                End If

                If oCONCEPTOS.Item("CRED").Capturado Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                Else
                    F_CUOTAFIJA_ = oTABLA_CREDITO_DIARIO_.CuotaFija
                    oCONCEPTOS.Item("CRED").Total = F_CUOTAFIJA_ - oANUALES.Item("CRED").AcumuladoMensual
                End If
                ' Spreads the amount evenly. With projected tax 900, 300 already withheld and 3
                ' remaining periods, IMP1 = (900 − 300) / 3 = 200 for this period.
                oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Total / F_DIAS_PENDIENTES_
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Total / F_DIAS_PENDIENTES_
            Else
                ' SUBS is zeroed only on this branch. In the PGR1 branch it keeps its prior Total,
                ' but the net here never reads it.
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
            End If

            ' A zero net writes neither 51 nor 51A, so both keep their previous Totals.
            F_TOTAL_ = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total
            If F_TOTAL_ > 0 Then
                oCONCEPTOS.Item("51").Total = F_TOTAL_
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf F_TOTAL_ < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = F_TOTAL_
            End If

            ' A captured 51 overrides and clears 51A. A captured 51A is applied afterwards and
            ' clears 51, so it takes precedence.
            If oCONCEPTOS.Item("51").Capturado Then
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If

                oCONCEPTOS.Item("51A").Total = 0
            End If

            If oCONCEPTOS.Item("51A").Capturado Then
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If

                oCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Variant of the projection that fills the month's remaining days with the daily salary
    ''' instead of repeating PGR1, and prorates by days rather than by periods. A period lasts 7
    ''' days for "SEMANAL" and 15 otherwise. For an uncaptured IMP1 only "SEMANAL" and "QUINCENAL"
    ''' compute a value; other categories leave IMP1 at its prior Total. Off month end a negative
    ''' net is cancelled by setting CRED equal to IMP1, and at month end a negative 51A is prorated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim F_ISRA_ As Double
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim F_IMPUESTO_ As Double
        Dim F_TOTAL_ As Double
        Dim F_LIMITFULL_ As Integer
        Dim F_DIAS_ As Double
        Dim F_DIAS_ANT_ As Double
        Dim F_DIASA_ As Integer
        Dim oTABLA_ISR_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_SUBSIDIO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_CREDITO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO

        Dim F_PERCEPCIONES8_ As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim F_DIAS_PENDIENTES_ As Double
        Dim F_DIAS_TRAB_ As Double
        Dim F_DIAS_IMSS_TOTALES_ As Integer

        Dim F_LIMITE_INFERIOR_ As Double
        Dim F_FACTOR_ As Double
        Dim F_CUOTAFIJA_ As Double

        Try


            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES
            ' Remaining periods including this one, floored at 1 as in d_51_ISPT_Proyecta, but
            ' held as a Double.
            F_DIAS_PENDIENTES_ = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            If F_DIAS_PENDIENTES_ <= 0 Then
                F_DIAS_PENDIENTES_ = 1
            End If


            ' F_DIAS_ANT_ counts the days of the remaining periods after this one. Weekly, with 4
            ' periods and current 2, it is 3 × 7 − 7 = 14. At month end it is 0, so no salary is
            ' projected.
            F_LIMITFULL_ = IIf(oPERIODO.Categoria = "SEMANAL", 7, 15)
            F_DIAS_ANT_ = IIf(oPERIODO.IsMesFin, 0, F_DIAS_PENDIENTES_ * F_LIMITFULL_)
            If F_DIAS_ANT_ > 0 Then
                F_DIAS_ANT_ = F_DIAS_ANT_ - F_LIMITFULL_
            End If

            ' F_DIAS_TRAB_ counts the days of the remaining periods including this one (21 in the
            ' same example) and is the prorating divisor. It is 0 only at month end, where no
            ' prorating branch divides by it; off month end it is at least 7. F_DIAS_IMSS_TOTALES_
            ' is the whole month in period days, for example 4 × 7 = 28.
            F_DIAS_TRAB_ = IIf(oPERIODO.IsMesFin, 0, F_DIAS_PENDIENTES_ * F_LIMITFULL_)
            F_DIAS_IMSS_TOTALES_ = oPERIODO.SecuenciasMes * F_LIMITFULL_


            ' These are the current-period days. F_DIASA_ adds the month's accumulated days for
            ' the same three concepts, and because it is an Integer, fractional day counts are
            ' rounded on assignment.
            F_DIAS_ = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DVAC").Total
            F_DIASA_ = F_DIAS_ + oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("SEPD").AcumuladoMensual + oANUALES.Item("DVAC").AcumuladoMensual

            ' A captured PGR1 (Cap1) is the whole base. Otherwise the base is this period's PGR1 +
            ' accumulated PGR1 + daily salary × days after this period: 1400 + 1400 + 200 × 14 =
            ' 5600.
            If oCONCEPTOS.Item("PGR1").Capturado Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total

            Else
                F_PERCEPCIONES8_ = oCONCEPTOS.Item("PGR1").Total + _
                                    oANUALES.Item("PGR1").AcumuladoMensual + _
                                    oTRABAJADOR.SueldoDiario * F_DIAS_ANT_
            End If
            ' This is tested after the capture step, so a captured Cap1 of 0 takes the zeroing
            ' branch, which here leaves SUBS untouched.
            If oCONCEPTOS.Item("PGR1").Total > 0 Then
                oTABLA_ISR_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(F_PERCEPCIONES8_)
                oTABLA_SUBSIDIO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(F_PERCEPCIONES8_)
                oTABLA_CREDITO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(F_PERCEPCIONES8_)
                'ISR                

                If oCONCEPTOS.Item("IMP1").Capturado Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                Else
                    F_LIMITE_INFERIOR_ = oTABLA_ISR_DIARIO_.LimiteInferior
                    F_IMPUESTO_ = oTABLA_ISR_DIARIO_.CuotaFija
                    F_FACTOR_ = oTABLA_ISR_DIARIO_.Excedente / 100
                    F_ISRA_ = (F_PERCEPCIONES8_ - F_LIMITE_INFERIOR_) * F_FACTOR_ + F_IMPUESTO_

                    ' Weekly, off month end, this period gets F_DIAS_ / F_DIAS_TRAB_ of the
                    ' remaining tax (projected tax less tax withheld): (900 − 0) / 21 × 7 = 300.
                    ' At month end the projected tax less tax withheld is taken in full. The
                    ' F_DIASA_ + F_DIAS_ = 0 test zeroes IMP1 when the month has no recorded days.
                    If oPERIODO.Categoria = "SEMANAL" Then
                        If oPERIODO.IsMesFin Then
                            If F_DIASA_ + F_DIAS_ = 0 Then
                                oCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                oCONCEPTOS.Item("IMP1").Total = F_ISRA_ - oANUALES.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If F_DIASA_ + F_DIAS_ = 0 Then
                                oCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                oCONCEPTOS.Item("IMP1").Total = (F_ISRA_ - oANUALES.Item("IMP1").AcumuladoMensual) / F_DIAS_TRAB_ * F_DIAS_
                            End If

                        End If
                    End If
                    ' Fortnightly, off month end, the full projected tax is prorated without
                    ' subtracting accumulated IMP1, unlike the weekly branch. At month end the
                    ' rule matches the weekly one.
                    If oPERIODO.Categoria = "QUINCENAL" Then
                        If oPERIODO.IsMesFin Then
                            If F_DIASA_ + F_DIAS_ = 0 Then
                                oCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                oCONCEPTOS.Item("IMP1").Total = F_ISRA_ - oANUALES.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If F_DIASA_ + F_DIAS_ = 0 Then
                                oCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                oCONCEPTOS.Item("IMP1").Total = F_ISRA_ / F_DIAS_TRAB_ * F_DIAS_
                            End If

                        End If
                    End If
                End If

                If oCONCEPTOS.Item("CRED").Capturado Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                Else

                    F_CUOTAFIJA_ = oTABLA_CREDITO_DIARIO_.CuotaFija
                    ' When the credit row's CuotaFija is positive, CRED follows the same weekly
                    ' and fortnightly rules as IMP1. Categories other than those two leave an
                    ' uncaptured CRED at its prior Total.
                    If F_CUOTAFIJA_ > 0 Then
                        If oPERIODO.Categoria = "SEMANAL" Then
                            If oPERIODO.IsMesFin Then
                                If F_DIASA_ + F_DIAS_ = 0 Then
                                    oCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    oCONCEPTOS.Item("CRED").Total = F_CUOTAFIJA_ - oANUALES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If F_DIASA_ + F_DIAS_ = 0 Then
                                    oCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    oCONCEPTOS.Item("CRED").Total = (F_CUOTAFIJA_ - oANUALES.Item("CRED").AcumuladoMensual) / F_DIAS_TRAB_ * F_DIAS_
                                End If

                            End If
                        End If
                        If oPERIODO.Categoria = "QUINCENAL" Then
                            If oPERIODO.IsMesFin Then
                                If F_DIASA_ + F_DIAS_ = 0 Then
                                    oCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    oCONCEPTOS.Item("CRED").Total = F_CUOTAFIJA_ - oANUALES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If F_DIASA_ + F_DIAS_ = 0 Then
                                    oCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    oCONCEPTOS.Item("CRED").Total = F_CUOTAFIJA_ / F_DIAS_TRAB_ * F_DIAS_
                                End If

                            End If
                        End If
                    Else
                        ' With no credit in the row, any credit already given this month is
                        ' reversed. For example, 150 of accumulated CRED makes this period's CRED
                        ' −150, which raises the net by 150.
                        oCONCEPTOS.Item("CRED").Total = 0
                        If oANUALES.Item("CRED").AcumuladoMensual > 0 Then
                            oCONCEPTOS.Item("CRED").Total = oANUALES.Item("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If


            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0


            End If

            ' The net is IMP1 − CRED, and SUBS is not used. A zero net writes neither 51 nor 51A.
            F_TOTAL_ = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total

            If F_TOTAL_ > 0 Then
                oCONCEPTOS.Item("51").Total = F_TOTAL_
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf F_TOTAL_ < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = F_TOTAL_
            End If

            ' Not binds tighter than And, so this applies off month end only. A nonzero 51A is
            ' cancelled: both outputs are zeroed and CRED is set equal to IMP1, so the period's
            ' credit exactly offsets its tax.
            If Not oPERIODO.IsMesFin And oCONCEPTOS.Item("51A").Total <> 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = 0
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("IMP1").Total

            End If


            ' At month end a negative 51A is scaled by the month's accumulated DVIG and SEPD plus
            ' this period's days, over the month's total period days: −300 × (21 + 7) / 28 = −300.
            If oPERIODO.IsMesFin And oCONCEPTOS.Item("51A").Total < 0 Then
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Total / F_DIAS_IMSS_TOTALES_ * _
                                            (oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("SEPD").AcumuladoMensual + F_DIAS_)

            End If

            ' Captured overrides come last. A captured 51 clears 51A, and a captured 51A, applied
            ' after it, clears 51.
            If oCONCEPTOS.Item("51").Capturado Then
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If

                oCONCEPTOS.Item("51A").Total = 0
            End If

            If oCONCEPTOS.Item("51A").Capturado Then
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
                oCONCEPTOS.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works per period without an accumulated collection. This period's PGR1 is projected to a
    ''' monthly amount, then taxed, subsidised and credited from the bracket rows, and each result
    ''' is prorated back to the period's days. Unlike the other 51 routines, a net of exactly zero
    ''' is written as 51 = 0 and 51A = 0.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim F_ISRA_ As Double
        Dim F_ISRD_ As Double
        Dim E_0_15_F_ As Double
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim T_0_17_F_ As Double
        Dim F_ACTUAL_ As Double
        Dim F_DIAS_PROYECTA_ As Double
        Dim F_DIAS_ As Double
        Dim DT_TABLA_ISRA_ As DataTable
        Dim F_PERCEPCION_DIARIA_ As Double
        Dim F_PERCEPCIONES_ As Double
        Dim F_LIMITE_SUBSIDIO_ As Double
        Dim F_IMPUESTO_ As Double
        Dim F_CUOTA_SUBSIDIO_ As Double
        Dim F_IMPUESTOA_ As Double
        Dim F_FACTOR_SUBSIDIO_ As Double
        Dim F_SUBSIDIO_ As Double
        Dim oTABLA_ISR_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_SUBSIDIO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_CREDITO_DIARIO_ As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO
        Dim F_CREDITO_ As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            F_DIAS_PROYECTA_ = gPARAMS02.DiasProyecta

            ' This fixed month length is used for every projection in this routine and replaces
            ' the parameter value read just above.
            F_DIAS_PROYECTA_ = 30.4166

            ' F_DIAS_ is a Double divisor below; with zero days the base is set to zero.
            F_DIAS_ = oCONCEPTOS.Item("DVIG").Total + _
                        oCONCEPTOS.Item("DVAC").Total + _
                        oCONCEPTOS.Item("DPEND").Total

            '---------------------------------------------------------------------------------------------------------
            'ISR POR AGUINALDO 
            '---------------------------------------------------------------------------------------------------------
            F_PERCEPCION_DIARIA_ = oCONCEPTOS.Item("PGR1").Total / F_DIAS_ * F_DIAS_PROYECTA_
            ' The monthly base is PGR1 / days × 30.4166, so 5000 over 15 days gives ≈ 10138.87. A
            ' nonzero capture replaces PGR1, and the base is recomputed from it without checking
            ' Capturado.
            If oCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                F_PERCEPCION_DIARIA_ = oCONCEPTOS.Item("PGR1").Total / F_DIAS_ * F_DIAS_PROYECTA_
            ElseIf oCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap2
                F_PERCEPCION_DIARIA_ = oCONCEPTOS.Item("PGR1").Total / F_DIAS_ * F_DIAS_PROYECTA_
            ElseIf oCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap3
                F_PERCEPCION_DIARIA_ = oCONCEPTOS.Item("PGR1").Total / F_DIAS_ * F_DIAS_PROYECTA_
            End If
            ' This runs after the capture overrides, so it also resets a base recomputed from a
            ' captured amount.
            If F_DIAS_ = 0 Then F_PERCEPCION_DIARIA_ = 0
            oTABLA_ISR_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(F_PERCEPCION_DIARIA_)
            oTABLA_SUBSIDIO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(F_PERCEPCION_DIARIA_)
            oTABLA_CREDITO_DIARIO_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(F_PERCEPCION_DIARIA_)

            F_PERCEPCIONES_ = oTABLA_ISR_DIARIO_.LimiteInferior
            F_IMPUESTO_ = oTABLA_ISR_DIARIO_.CuotaFija
            F_IMPUESTOA_ = oTABLA_ISR_DIARIO_.Excedente / 100
            ' Applies the bracket tax to the monthly base, then prorates it to the period as tax /
            ' 30.4166 × days. For example, 900 over 15 days gives ≈ 443.83.
            F_ISRD_ = (F_PERCEPCION_DIARIA_ - F_PERCEPCIONES_) * F_IMPUESTOA_ + F_IMPUESTO_
            oCONCEPTOS.Item("IMP1").Total = (F_ISRD_ / F_DIAS_PROYECTA_) * F_DIAS_
            If oCONCEPTOS.Item("IMP1").Capturado Then
                If oCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                ElseIf oCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap2
                ElseIf oCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap3
                End If
            End If

            'SUBSIDIO
            F_LIMITE_SUBSIDIO_ = oTABLA_SUBSIDIO_DIARIO_.LimiteInferior
            ' Subsidy = ((base − subsidy LimiteInferior) × the tax row's rate × the subsidy row's
            ' Excedente/100 + subsidy CuotaFija) × gPARAMS02.FactorSubcidio. F_IMPUESTOA_ comes
            ' from the tax row, so both rows shape the excess part.
            F_CUOTA_SUBSIDIO_ = oTABLA_SUBSIDIO_DIARIO_.CuotaFija
            F_FACTOR_SUBSIDIO_ = oTABLA_SUBSIDIO_DIARIO_.Excedente / 100
            F_SUBSIDIO_ = (((F_PERCEPCION_DIARIA_ - F_LIMITE_SUBSIDIO_) * F_IMPUESTOA_ * F_FACTOR_SUBSIDIO_ + F_CUOTA_SUBSIDIO_) * gPARAMS02.FactorSubcidio)
            ' SUBS gets the factored share and SUBN the rest of the unfactored amount, both
            ' prorated, so SUBS + SUBN equals the full prorated amount. For example, a full amount
            ' of 400 with factor 0.5 over 15 of 30.4166 days gives SUBS ≈ 98.63 and SUBN ≈ 98.63.
            oCONCEPTOS.Item("SUBS").Total = (F_SUBSIDIO_ / F_DIAS_PROYECTA_) * F_DIAS_
            oCONCEPTOS.Item("SUBN").Total = ((((F_PERCEPCION_DIARIA_ - F_LIMITE_SUBSIDIO_) * F_IMPUESTOA_ * F_FACTOR_SUBSIDIO_ + F_CUOTA_SUBSIDIO_) - F_SUBSIDIO_) / F_DIAS_PROYECTA_) * F_DIAS_


            'CREDITO
            F_CREDITO_ = oTABLA_CREDITO_DIARIO_.CuotaFija
            ' The credit row's CuotaFija is prorated by days. Nonzero caps replace it without
            ' checking Capturado.
            oCONCEPTOS.Item("CRED").Total = (F_CREDITO_ / F_DIAS_PROYECTA_) * F_DIAS_
            If oCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
            ElseIf oCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap2
            ElseIf oCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap3
            End If

            '-*----------------------------------------------------------------------------------------------------------
            '51.ISPT:Impuesto Sobre Productos del Trabajo
            '51A.ISPT:Impuesto Sobre Productos del Trabajo a Favor
            '-*---------------------------------------------------------------------------------------------------------

            F_ISRA_ = oCONCEPTOS.Item("IMP1").Total - (oCONCEPTOS.Item("SUBS").Total + oCONCEPTOS.Item("CRED").Total)

            ' The net is IMP1 − (SUBS + CRED). A zero net falls to the Else branch here, so both
            ' 51 and 51A are written.
            If F_ISRA_ > 0 Then
                oCONCEPTOS.Item("51").Total = F_ISRA_
                oCONCEPTOS.Item("51A").Total = 0
            Else
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = F_ISRA_
            End If
            ' 51 is overridden only when Capturado, and unlike the other routines this does not
            ' clear 51A.
            If oCONCEPTOS.Item("51").Capturado Then
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' 51A's caps apply whenever one is nonzero, with no Capturado check, and 51 is not
            ' cleared, so both outputs can end up nonzero.
            If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
            ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
            ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + oTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B as an adjustment for the amounts in concepts 30 and 21 whose Reglamento is 86.
    ''' Each taxable part (Total less its EX counterpart) is spread over 365 days to give a monthly
    ''' share. The marginal ISPT rate that share adds on top of a 30-day salary is then applied to
    ''' the whole taxable part. In special periods that are not IsEspecial2, the routine also clears
    ''' 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim F_SUELDO_ir_ As Double
        Dim F_REGLAMENTO81_30A_ As Double
        Dim F_REGLAMENTO81_21A_ As Double
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim F_LIMITFULL_ As Integer
        Dim ir86_dt As Double
        Dim ir86_dt_A_dt As Double
        Dim ir86_30_ As Double
        Dim ir86_21_ As Double
        Dim oIMPUESTOS_DIARIO_ As New CLS_IMPUESTOS
        Dim oIMPUESTOS_DIARIO_30_ As New CLS_IMPUESTOS
        Dim oIMPUESTOS_DIARIO_21_ As New CLS_IMPUESTOS
        Dim F_SUELDO_30_REGLAMENTO_81_ As Double
        Dim F_SUELDO_21_REGLAMENTO_81_ As Double
        Dim F_SUELDO_ir_30_ As Double
        Dim F_SUELDO_ir_21_ As Double
        Try

            oCONCEPTOS = mCONCEPTOS
            F_LIMITFULL_ = 30
            ' The baseline is 30 days of daily salary, whose ISPT is the reference for both
            ' marginal calculations below.
            F_SUELDO_ir_ = mTRABAJADOR.SueldoDiario * F_LIMITFULL_
            oIMPUESTOS_DIARIO_.CalculoReglamento113_(F_SUELDO_ir_)


            '=====================================================================================================================
            'Reglamento 86

            '------------------------------------------------------------------------------------------------------------
            'Dias Aguinaldo
            '------------------------------------------------------------------------------------------------------------
            If oCONCEPTOS.Item("30").Reglamento = 86 Then

                'Hay capturado 51B que es el ajuste anual
                If oCONCEPTOS.Item("51B").Capturado Then
                    ' A captured 51B, or failing that a captured 51D, supplies the amount for 30
                    ' directly through its Cap1.
                    ir86_30_ = oCONCEPTOS.Item("51B").Cap1
                    'El ajuste xxajuste esta en $  
                ElseIf oCONCEPTOS.Item("51D").Capturado Then
                    ir86_30_ = oCONCEPTOS.Item("51D").Cap1
                Else
                    'El ajuste xxajuste esta en dias
                    F_REGLAMENTO81_30A_ = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("EX30").Total

                    ' Monthly share of the taxable part: 3650 / 365 × 30 = 300.
                    F_SUELDO_30_REGLAMENTO_81_ = F_REGLAMENTO81_30A_ / 365 * F_LIMITFULL_

                    F_SUELDO_ir_30_ = F_SUELDO_ir_ + F_SUELDO_30_REGLAMENTO_81_
                    oIMPUESTOS_DIARIO_30_.CalculoReglamento113_(F_SUELDO_ir_30_)

                    ' Marginal rate = extra ISPT from adding the share ÷ the share, applied to the
                    ' full taxable part. With a salary of 6000, ISPT(6300) − ISPT(6000) = 60, so
                    ' the rate is 60 / 300 = 0.2 and the adjustment is 3650 × 0.2 = 730. A zero
                    ' share gives 0 instead of dividing.
                    ir86_dt = oIMPUESTOS_DIARIO_30_.ISPT - oIMPUESTOS_DIARIO_.ISPT
                    If F_SUELDO_30_REGLAMENTO_81_ <> 0 Then
                        ir86_dt_A_dt = ir86_dt / F_SUELDO_30_REGLAMENTO_81_
                        ir86_30_ = F_REGLAMENTO81_30A_ * ir86_dt_A_dt
                    Else
                        ir86_30_ = 0
                    End If
                End If
            Else
                ir86_30_ = 0
            End If

            '------------------------------------------------------------------------------------------------------------
            'Dias de vacaciones
            '------------------------------------------------------------------------------------------------------------
            If oCONCEPTOS.Item("21").Reglamento = 86 Then

                'El ajuste xxajuste esta en $  
                If oCONCEPTOS.Item("51B").Capturado Then
                    ' For concept 21 only a captured 51B is used; 51D is not consulted here.
                    ir86_21_ = oCONCEPTOS.Item("51B").Cap1
                Else
                    'El ajuste xxajuste esta en dias
                    F_REGLAMENTO81_21A_ = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("EX21").Total
                    ' Same marginal-rate computation as for concept 30, with EX21 as the part
                    ' subtracted from the Total.
                    F_SUELDO_21_REGLAMENTO_81_ = F_REGLAMENTO81_21A_ / 365 * F_LIMITFULL_

                    F_SUELDO_ir_21_ = F_SUELDO_ir_ + F_SUELDO_21_REGLAMENTO_81_
                    oIMPUESTOS_DIARIO_21_.CalculoReglamento113_(F_SUELDO_ir_21_)

                    ir86_dt = oIMPUESTOS_DIARIO_21_.ISPT - oIMPUESTOS_DIARIO_.ISPT
                    If F_SUELDO_21_REGLAMENTO_81_ <> 0 Then
                        ir86_dt_A_dt = ir86_dt / F_SUELDO_21_REGLAMENTO_81_
                        ir86_21_ = F_REGLAMENTO81_21A_ * ir86_dt_A_dt
                    Else
                        ir86_21_ = 0
                    End If
                End If
            Else
                ir86_21_ = 0

            End If

            ' 51B's Total is overwritten with the sum of both parts, so any value set earlier for
            ' it is replaced.
            oCONCEPTOS.Item("51B").Total = ir86_30_ + ir86_21_


            ' For this kind of period the withholding outputs and their IMP1 and CRED inputs are
            ' zeroed. 51B keeps the value just written.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                oCONCEPTOS.Item("51A").Total = 0
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_REEF.d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Computes 51C as PGR3 × the effective ISPT rate on a month of daily salary. A captured 51C
    ''' instead takes its first nonzero cap, or 0 if all caps are zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)



        Dim SueldoMensual As Double
        Dim DiasMes As Integer
        Dim PorcentajeISR As Double = 0
        Dim PGR3 As Double
        Dim ISPT79 As Double

        Dim oISR As New CLS_IMPUESTOS

        Try


            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' The month length comes from the calendar month of the period's FechaInicial,
                    ' so February gives 28 or 29 days.
                    DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes
                    oISR.CalculoReglamento113_(SueldoMensual)
                    ' Effective rate example: 200 × 31 = 6200 of salary with an ISPT of 620 gives
                    ' 0.10, so a PGR3 of 1000 yields 51C = 100.
                    PorcentajeISR = oISR.ISPT / SueldoMensual
                    PGR3 = mCONCEPTOS.Item("PGR3").Total

                    ISPT79 = PGR3 * PorcentajeISR
                    .Total = ISPT79
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' 51D changes only when Capturado: its Total becomes Cap1 if Cap3 is 0, otherwise the fixed
    ''' 0.01. When uncaptured it keeps its Total. d_51x_REGLAMENTO_86_ reads 51D's Cap1 when 51B is
    ''' not captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 51B takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If all are
    ''' zero the Total is left as it is, for example the value written by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("51B").Cap1 <> 0 Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap1
            ElseIf oCONCEPTOS.Item("51B").Cap2 <> 0 Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap2
            ElseIf oCONCEPTOS.Item("51B").Cap3 <> 0 Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try

    End Function

End Class
