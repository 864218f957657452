' Deduction routines that each fill in the Total, and for balance-based entries also the Saldo, of
' one entry in a concept collection keyed by string codes. A caller passes in the collection, and
' results come back only by changing its entries, since each Function declares no return type and
' has no Return, so it yields Nothing. Most routines give captured amounts (Capturado with Cap1,
' Cap2, Cap3) priority. Otherwise they compute from worker fields, the shared gPARAMS02 settings,
' balance records, or the totals of other codes such as PERC, 45, DPEND, DVIG and DVAC, so those
' must be computed before these routines run. Each routine catches its own exceptions, shows the
' message in a dialog and leaves any changes already made in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' When the entry is captured, the first nonzero of Cap1, Cap2, Cap3 becomes the Total, and if
    ''' all three are zero the Total keeps whatever value it had before the call. When it is not
    ''' captured, the amount comes from the balance records for code 57.
    ''' </summary>
    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            Dim mDXP As Double

            mC = mCONCEPTOS

            If mC("57").Capturado Then
                If mC("57").Cap1 <> 0 Then
                    mC("57").Total = mC("57").Cap1

                ElseIf mC("57").Cap2 <> 0 Then
                    mC("57").Total = mC("57").Cap2

                ElseIf mC("57").Cap3 <> 0 Then
                    mC("57").Total = mC("57").Cap3

                End If

            Else

                ' Both values are reset because the loop below only adds with +=, so a repeated
                ' call would otherwise double the amounts from the balance records.
                mC("57").Total = 0
                mC("57").Saldo = 0

                If Not mSALDOS Is Nothing Then
                    For Each S As CLS_SALDOS In mSALDOS
                        If S.ClaveConcepto = "57" Then

                            ' The deduction is capped at the outstanding balance. With Saldo 1000
                            ' and Descuento 300, mDXP is 700, so Total grows by 300 and Saldo by
                            ' 700. With Saldo 200 and Descuento 300, mDXP is -100, so Total grows
                            ' by 200 and Saldo by 0. When the two are equal, the Saldo is taken
                            ' and nothing remains.
                            mDXP = S.Saldo - S.Descuento

                            With mC("57")
                                .Total += IIf(mDXP > 0, S.Descuento, S.Saldo)
                            End With

                            ' Total and Saldo both add up across every record with key 57, so with
                            ' several records Saldo holds the sum of their remainders.
                            mC("57").Saldo += IIf(mDXP > 0, mDXP, 0)

                        End If
                    Next

                End If

            End If
        Catch ex As Exception
            ' The error is only displayed and not rethrown, so the caller continues with whatever
            ' Total and Saldo were written before the failure.
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this rule. In the captured branch only Cap1
    ''' counts, and zero gives a Total of 0.
    ''' </summary>
    Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("58").Capturado Then
                If mC("58").Cap1 <> 0 Then
                    mC("58").Total = mC("58").Cap1
                Else
                    mC("58").Total = 0
                End If

            Else
                ' Only worker types "SA" and "SB", compared after trimming, receive the fixed
                ' amount from gPARAMS02. For any other type this branch leaves the Total as it was
                ' before the call.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or _
                   mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    mC("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

                ' Clears the amount when the PERC total equals the code 45 total, so that nothing
                ' else was earned; for example PERC 500 and 45 500 gives 0. The result therefore
                ' depends on PERC and 45 already holding their final values.
                If mC("PERC").Total - mC("45").Total = 0 Then
                    mC("58").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The captured branch takes Cap1, or 0 when Cap1 is zero. The computed branch assigns the
    ''' enrollment amount from gPARAMS02 only when the condition below holds, and otherwise leaves
    ''' the Total untouched.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mCM As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS
            mCM = mANUALES

            If mC("58A").Capturado Then
                If mC("58A").Cap1 <> 0 Then
                    mC("58A").Total = mC("58A").Cap1
                Else
                    mC("58A").Total = 0
                End If

            Else
                ' AndAlso keeps ToUpper from running on a Nothing UltimoMovimiento, and ToUpper
                ' makes "a" match as well. Because And binds tighter than Or, the last group is
                ' true when FechaUltimoMov lies between FechaInicial and FechaFinal inclusive, or
                ' when the DPEND total is above zero, even with the date outside the period.
                If (Not mTRABAJADOR.UltimoMovimiento Is Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And _
                   (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or _
                   mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                   (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And _
                   mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or mC("DPEND").Total > 0) Then

                    mC("58A").Total = gPARAMS02.InscripcionSindical

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            Dim mDVAC As Double
            Dim mFALT As Double
            Dim mDPP As Double
            Dim mSMO As Double

            Dim mSMD As Double
            Dim mDCO As Double

            Dim mMTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mC = mCONCEPTOS
            mMTR = mTRABAJADOR

            mPER = mPERIODO

            ' Sets the day base. When concept 50 is captured, it is the worked days minus the DVAC
            ' total, so 15 worked days and 3 in DVAC give 12. Otherwise it is the DVIG total.
            If mC("50").Capturado Then
                mDVAC = mMTR.DiasTrabajados - mC("DVAC").Total
            Else
                mDVAC = mC("DVIG").Total
            End If

            ' Passes the worker's Clave and the period's cut-off dates, FechaCorteInicial and
            ' FechaCorteFinal, rather than FechaInicial and FechaFinal.
            mFALT = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mMTR.Clave, mPER.FechaCorteInicial, mPER.FechaCorteFinal)

            mDPP = mFALT * 0.1666

            ' Uses UMA_Diario only when Aplica_Uma is exactly "SI", with no trimming or case
            ' folding. Any other value, including "si", selects SalarioMinimoDf.
            mSMO = IIf(mMTR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Threshold the daily salary must exceed; for example, a base of 100 gives 100 * 0.2 /
            ' 8.33 * 100, about 240.10.
            mSMD = mSMO * 0.2 / 8.33 * 100.0#

            ' The captured Cap1 wins, and a zero Cap1 gives 0, whatever the salary threshold or
            ' the settings flag.
            If mC("59").Capturado Then
                If mC("59").Cap1 <> 0 Then
                    mC("59").Total = mC("59").Cap1

                Else
                    mC("59").Total = 0

                End If

            Else
                ' Both the strict salary comparison and the DescuentoComedor flag must hold, or
                ' the Total keeps its previous value. For example, a base of 100 with a day base
                ' of 12 and a DPEND of 2 gives 14 days and a Total of 100 * 0.2 * 14 = 280.
                If mMTR.SueldoDiario > mSMD AndAlso gPARAMS02.DescuentoComedor Then
                    mDCO = mDVAC + mC("DPEND").Total
                    mC("59").Total = mSMO * 0.2 * mDCO
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable. The captured branch takes the first nonzero of Cap1, Cap2, Cap3 and leaves the
    ''' Total unchanged when all are zero.
    ''' </summary>
    Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            Dim mMTR As CLS_TRABAJADORc

            mC = mCONCEPTOS
            mMTR = mTRABAJADOR

            If mC("60").Capturado Then
                If mC("60").Cap1 <> 0 Then
                    mC("60").Total = mC("60").Cap1

                ElseIf mC("60").Cap2 <> 0 Then
                    mC("60").Total = mC("60").Cap2

                ElseIf mC("60").Cap3 <> 0 Then
                    mC("60").Total = mC("60").Cap3

                End If

            Else
                ' Unlike the union fee routine, types other than "SA" and "SB" are set to 0 here
                ' rather than left as they were.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or _
                    mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    mC("60").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    mC("60").Total = 0
                End If

                ' Same rule as the union fee: with no earnings besides code 45, this amount is
                ' cleared, so PERC and 45 must already be final.
                If mC("PERC").Total - mC("45").Total = 0 Then
                    mC("60").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capturado is not checked here; the first nonzero of Cap1, Cap2, Cap3 becomes the Total, and
    ''' when all three are zero the earlier Total stays.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("60A").Cap1 <> 0 Then
                mC("60A").Total = mC("60A").Cap1

            ElseIf mC("60A").Cap2 <> 0 Then
                mC("60A").Total = mC("60A").Cap2

            ElseIf mC("60A").Cap3 <> 0 Then
                mC("60A").Total = mC("60A").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same cascade with no Capturado check: the first nonzero captured value wins, and if none is
    ''' nonzero the Total is left unchanged.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("60B").Cap1 <> 0 Then
                mC("60B").Total = mC("60B").Cap1

            ElseIf mC("60B").Cap2 <> 0 Then
                mC("60B").Total = mC("60B").Cap2

            ElseIf mC("60B").Cap3 <> 0 Then
                mC("60B").Total = mC("60B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only the captured values decide the Total, by the same Cap1, Cap2, Cap3 cascade, and no
    ''' worker field is read.
    ''' </summary>
    Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            Dim mMTR As CLS_TRABAJADORc

            mMTR = mTRABAJADOR

            mC = mCONCEPTOS

            If mC("61").Cap1 <> 0 Then
                mC("61").Total = mC("61").Cap1

            ElseIf mC("61").Cap2 <> 0 Then
                mC("61").Total = mC("61").Cap2

            ElseIf mC("61").Cap3 <> 0 Then
                mC("61").Total = mC("61").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only Cap1 matters, and Capturado is not consulted: a nonzero Cap1 is copied and anything
    ''' else resets the Total to 0.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim mDXP As Double

            If mCONCEPTOS("62").Cap1 <> 0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1

            Else

                mCONCEPTOS("62").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In the captured branch only Cap1 counts, with 0 as the fallback. Otherwise the amount is
    ''' built from the balance records for code 63 by the same capping rule as code 57.
    ''' </summary>
    Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim mDXP As Double

            If mCONCEPTOS("63").Capturado Then
                If mCONCEPTOS("63").Cap1 <> 0 Then
                    mCONCEPTOS("63").Total = mCONCEPTOS("63").Cap1

                Else
                    mCONCEPTOS("63").Total = 0

                End If

            Else
                ' Reset first because the loop accumulates. For example, records (Saldo 500,
                ' Descuento 200) and (Saldo 100, Descuento 150) give a Total of 200 + 100 = 300
                ' and a Saldo of 300 + 0 = 300.
                mCONCEPTOS("63").Total = 0
                mCONCEPTOS("63").Saldo = 0

                If Not mSALDOS Is Nothing Then
                    For Each S As CLS_SALDOS In mSALDOS
                        If S.ClaveConcepto = "63" Then

                            mDXP = S.Saldo - S.Descuento

                            With mCONCEPTOS("63")
                                .Total += IIf(mDXP > 0, S.Descuento, S.Saldo)
                            End With

                            mCONCEPTOS("63").Saldo += IIf(mDXP > 0, mDXP, 0)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the entry is captured, taking Cap1 or 0. When it is not captured, nothing
    ''' here changes the Total.
    ''' </summary>
    Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("64").Capturado Then
                If mCONCEPTOS("64").Cap1 <> 0 Then
                    mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1

                Else
                    mCONCEPTOS("64").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule: Cap1 or 0 when captured, no change at all when not captured.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("64A").Capturado Then
                If mC("64A").Cap1 <> 0 Then
                    mC("64A").Total = mC("64A").Cap1

                Else
                    mC("64A").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The captured Cap1 is a daily rate multiplied by the DVIG total, so 10 with 15 days gives
    ''' 150. Cap2 and Cap3 are flat amounts, and all zero gives 0.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mDias As CLS_PERIODO
            Dim mSMD As Double

            Dim mMTR As CLS_TRABAJADORc

            mC = mCONCEPTOS
            mMTR = mTRABAJADOR

            mDias = mPERIODO

            If mC("65").Capturado Then
                If mC("65").Cap1 <> 0 Then
                    mC("65").Total = mC("65").Cap1 * mC("DVIG").Total

                ElseIf mC("65").Cap2 <> 0 Then
                    mC("65").Total = mC("65").Cap2

                ElseIf mC("65").Cap3 <> 0 Then
                    mC("65").Total = mC("65").Cap3

                Else
                    mC("65").Total = 0

                End If

            Else
                ' This branch always uses SalarioMinimoDf and ignores the UMA choice used by the
                ' meal routine.
                mSMD = gPARAMS02.SalarioMinimoDf

                ' A non-blank Referencia gives SalarioMinimoDf * 0.2 * the period's Dias, for
                ' example 100 * 0.2 * 15 = 300. A blank one leaves the Total as it was, and a
                ' Nothing one throws on Trim, which lands in the handler below.
                If mMTR.Referencia.Trim <> "" Then 'tiene vivienda
                    mC("65").Total = mSMD * 0.2 * mDias.Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, like the savings routines: Cap1 or 0 when captured, and otherwise the existing
    ''' Total is kept.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65A").Capturado Then
                If mC("65A").Cap1 <> 0 Then
                    mC("65A").Total = mC("65A").Cap1

                Else
                    mC("65A").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Plain captured-value cascade with no Capturado check; all zero leaves the Total unchanged.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65B").Cap1 <> 0 Then
                mC("65B").Total = mC("65B").Cap1

            ElseIf mC("65B").Cap2 <> 0 Then
                mC("65B").Total = mC("65B").Cap2

            ElseIf mC("65B").Cap3 <> 0 Then
                mC("65B").Total = mC("65B").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is read as a number of days and priced at the worker's daily salary, so 2 days at 350
    ''' gives 700. Cap2 and Cap3 are used as flat amounts.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            Dim mTRAB As CLS_TRABAJADORc

            mC = mCONCEPTOS

            mTRAB = mTRABAJADOR


            If mC("65C").Cap1 <> 0 Then
                mC("65C").Total = mC("65C").Cap1 * mTRAB.SueldoDiario

            ElseIf mC("65C").Cap2 <> 0 Then
                mC("65C").Total = mC("65C").Cap2

            ElseIf mC("65C").Cap3 <> 0 Then
                mC("65C").Total = mC("65C").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3, without a Capturado check; otherwise the previous Total
    ''' is kept.
    ''' </summary>
    Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65D").Cap1 <> 0 Then
                mC("65D").Total = mC("65D").Cap1

            ElseIf mC("65D").Cap2 <> 0 Then
                mC("65D").Total = mC("65D").Cap2

            ElseIf mC("65D").Cap3 <> 0 Then
                mC("65D").Total = mC("65D").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-value cascade, with no computed fallback.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65E").Cap1 <> 0 Then
                mC("65E").Total = mC("65E").Cap1

            ElseIf mC("65E").Cap2 <> 0 Then
                mC("65E").Total = mC("65E").Cap2

            ElseIf mC("65E").Cap3 <> 0 Then
                mC("65E").Total = mC("65E").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same cascade; when no captured value is nonzero, the Total keeps its prior value.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65F").Cap1 <> 0 Then
                mC("65F").Total = mC("65F").Cap1

            ElseIf mC("65F").Cap2 <> 0 Then
                mC("65F").Total = mC("65F").Cap2

            ElseIf mC("65F").Cap3 <> 0 Then
                mC("65F").Total = mC("65F").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same cascade of Cap1, Cap2, Cap3 with no Capturado check.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65G").Cap1 <> 0 Then
                mC("65G").Total = mC("65G").Cap1

            ElseIf mC("65G").Cap2 <> 0 Then
                mC("65G").Total = mC("65G").Cap2

            ElseIf mC("65G").Cap3 <> 0 Then
                mC("65G").Total = mC("65G").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same cascade, and no worker or period data is read.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65H").Cap1 <> 0 Then
                mC("65H").Total = mC("65H").Cap1

            ElseIf mC("65H").Cap2 <> 0 Then
                mC("65H").Total = mC("65H").Cap2

            ElseIf mC("65H").Cap3 <> 0 Then
                mC("65H").Total = mC("65H").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: Cap1 or 0 when captured; when not captured, no change is made.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65I").Capturado Then
                If mC("65I").Cap1 <> 0 Then
                    mC("65I").Total = mC("65I").Cap1

                Else
                    mC("65I").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-only like the entry above: Cap1 or 0 when captured, with no change otherwise.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS

            mC = mCONCEPTOS

            If mC("65J").Capturado Then
                If mC("65J").Cap1 <> 0 Then
                    mC("65J").Total = mC("65J").Cap1

                Else
                    mC("65J").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
