' Computes one worker's payroll earnings and day-based adjustments for a period. It works through
' a shared concept collection keyed by short codes such as "01", "DNOM", "DVIG" or "PGR1". Each
' function either takes a captured value (Cap1 as days or a quantity, Cap2 or Cap3 as amounts) or
' calculates one from day counters and the worker's daily salary. Captured day counts are written
' back into those counters, and functions 01 and 02 both write DNOM, so results depend on call
' order. Functions 01, 01A, 01B, 03 and 04 add their Total into PGR1 with +=, so calling one twice
' without resetting PGR1 counts its amount twice. Each function then sets Exento to 0 and Gravado
' to Total, and any exception is shown in a message box naming the function, which skips that
' function's remaining assignments.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "Imports"

Imports LORVAVEX.ZALBENO.SERVICIOS
Imports LORVAVEX.ZALBENO.CALCULO.VISUALNOMINA
Imports RECURSOS = LORVAVEX.ZALBENO.RECURSOS.CONCEPTOS

#End Region

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_CRYSTAL
        Implements I_FORMULARIO

        Private OPERACION As String

#Region "Percepciones"

        ''' <summary>
        ''' Sets concept 01 (salary). A captured Cap1 is a day count: it is copied into DNOM and
        ''' multiplied by the daily salary. If Cap1 is 0, a nonzero Cap2 is used as the amount, and
        ''' otherwise the total is 0. In the calculated case the day count comes from DVIG.Total.
        ''' When the worker had a movement inside the period, those days are split between the
        ''' current and the previous daily salary. The final Total is added to PGR1.
        ''' </summary>
        Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                ' Capturado picks the branch: a captured value overrides everything the calculated
                ' branch would derive.
                If mCPT("01").Capturado Then
                    '*** CAPTURADAS SUELDOS ***'
                    If mCPT("01").Cap1 <> 0 Then
                        ' DNOM is assigned here, while p_02_SeptimoDia adds to it with +=. If
                        ' p_02_SeptimoDia runs first, this assignment discards the days it added.
                        mCPT("DNOM").Total = mCPT("01").Cap1
                        mCPT("01").Total = mTRAB.SueldoDiario * mCPT("01").Cap1
                    ElseIf mCPT("01").Cap2 <> 0 Then
                        mCPT("01").Total = mCPT("01").Cap2
                    Else
                        mCPT("01").Total = 0
                    End If
                Else
                    '*** CALCULADAS SUELDOS ***'
                    '****** PARCHE ******'
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' In either PagoVigencia setting Cap1 receives DVIG.Total. That day count
                        ' drives the non-movement branch below, and the movement branch reads
                        ' DVIG.Total directly.
                        mCPT("01").Cap1 = mCPT("DVIG").Total
                    Else
                        mCPT("01").Cap1 = mCPT("DVIG").Total
                    End If
                    '**** PARCHE ******'
                    If mTRAB.MovimientoEnPeriodoActual(mTRAB, mPRD.FechaInicial, mPRD.FechaFinal) Then

                        ' mDIFDIAS moves one day from the current-salary portion to the
                        ' previous-salary portion. Both formulas below subtract it from
                        ' DiasMovimiento, so the two day counts still add up to DVIG.Total.
                        Dim mDIFDIAS As Integer = 0
                        ' The single-day shift applies only when every condition holds: the period
                        ' category starts with "Q", the period has 16 days, the worker's category
                        ' factor is "C", PagoConfianza is True and the period closes a month. VB's
                        ' And evaluates every operand, so each property is read even when an
                        ' earlier one is false.
                        If Mid(mPRD.Categoria, 1, 1) = "Q" And mPRD.Dias = 16 And mTRAB.CategoriaFactor = "C" And
                            gPARAMS02.PagoConfianza = True And mPRD.IsMesFin = True Then
                            mDIFDIAS = 1
                        End If

                        Dim mDiffAnterior, mDiffActuales As Double
                        ' Example: SueldoDiario 400, DiasMovimiento 6, mDIFDIAS 1 gives 400 * 5 =
                        ' 2000 at the current salary.
                        mDiffActuales = mTRAB.SueldoDiario * (mTRAB.DiasMovimiento - mDIFDIAS)
                        ' Continuing the example with DVIG 16 and SalarioAnterior 350: 350 * (16 -
                        ' 5) = 3850, so Total becomes 5850 for 16 days in all.
                        mDiffAnterior = mTRAB.SalarioAnterior * (mCPT("DVIG").Total - (mTRAB.DiasMovimiento - mDIFDIAS))

                        mCPT("01").Total = mDiffActuales + mDiffAnterior
                    Else
                        ' Without a movement in the period, the whole day count in Cap1 is paid at
                        ' the current daily salary.
                        mCPT("01").Total = mTRAB.SueldoDiario * mCPT("01").Cap1
                    End If
                End If
                ' No exempt portion is computed for salary, so the full total is taxable.
                mCPT("01").Exento = 0
                mCPT("01").Gravado = mCPT("01").Total - mCPT("01").Exento
                ' PGR1 accumulates the salary total together with the other perceptions that add
                ' to it.
                mCPT("PGR1").Total += mCPT("01").Total
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 01A. A captured Cap1 is taken directly as the amount. Otherwise the
        ''' worker's full monthly salary is used, with no day proration. The result is added to
        ''' PGR1.
        ''' </summary>
        Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                If mCPT("01A").Capturado Then
                    mCPT("01A").Total = mCPT("01A").Cap1
                Else
                    mCPT("01A").Total = mTRAB.SueldoMensual
                End If
                ' The addition to PGR1 happens before Exento and Gravado are set. Neither of those
                ' affects Total, so the order does not change the amount added.
                mCPT("PGR1").Total += mCPT("01A").Total
                mCPT("01A").Exento = 0
                mCPT("01A").Gravado = mCPT("01A").Total - mCPT("01A").Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_01A_Honorarios : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 01B only when it is captured, taking Cap1 as the amount. When it is not
        ''' captured, Total keeps whatever value it held on entry, and that value is still added to
        ''' PGR1 and marked fully taxable.
        ''' </summary>
        Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCPT("01B").Capturado Then
                    mCPT("01B").Total = mCPT("01B").Cap1
                End If
                mCPT("PGR1").Total += mCPT("01B").Total
                mCPT("01B").Exento = 0
                mCPT("01B").Gravado = mCPT("01B").Total - mCPT("01B").Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_01B_HonorariosAsimilables : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02. A captured Cap1 is a day count paid at the daily salary; it is also
        ''' added to DNOM and stored in SEPD.Total. Cap2 or Cap3 are used as fixed amounts, in that
        ''' priority. In the calculated case the day count comes from SEPD, and the total is not
        ''' added to PGR1.
        ''' </summary>
        Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02")

                If mCPT.Capturado Then
                    '*** CAPTURADAS SIETE DIAS ***'
                    If mCPT.Cap1 <> 0 Then
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM grows by the captured days, so after p_01_Sueldo has set the salary
                        ' days, DNOM holds both counts. For example, 15 + 2 = 17.
                        mCONCEPTOS("DNOM").Total += mCPT.Cap1
                        ' Storing the days in SEPD.Total lets the calculated branch of a later
                        ' call read them when PagoVigencia is not "NO".
                        mCONCEPTOS("SEPD").Total = mCPT.Cap1
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If

                Else

                    '*** CALCULADAS SIETE DIAS ***'
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO" the day count comes from SEPD.Cap1; any other
                        ' value uses SEPD.Total. Example: 2 days at a daily salary of 300 gives
                        ' 600.
                        mCPT.Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        mCPT.Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02A as a negative amount. Captured days are stored in DIASF.Total and
        ''' multiplied by the daily salary and -1. Example: 2 days at 300 gives -600. Cap2 and Cap3
        ''' are copied as entered, so they keep their own sign. The calculated case reads its day
        ''' count from DIASF.Total.
        ''' </summary>
        Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02A")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = mCPT.Cap1
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    ' Cap1 mirrors the DIASF day count, so the concept shows the days used for the
                    ' deduction.
                    mCPT.Cap1 = mCONCEPTOS("DIASF").Total
                    ' Both branches of this test compute the same product: DIASF days times daily
                    ' salary times -1.
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        mCPT.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                    Else
                        mCPT.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                    End If
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02A_FaltaInjust : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02B with the same captured and calculated rules as 02A, using the DINCAP
        ''' counter for the day count. The result is a deduction of days times daily salary.
        ''' </summary>
        Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '02A faltas injustificadas          (02A) 
                '02B Incapacidad por E.G.    (02B) 
                '02C Incapacidad por maternidad     (02C)
                '02D Incapacidad por R.T.       (02D) 
                '02E Permiso sin sueldo                 (02E)
                '02F Permiso con sueldo                 (02F) 
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02B")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        ' A captured day count overwrites DINCAP.Total rather than adding to it,
                        ' so only this concept's days remain in the counter.
                        mCONCEPTOS("DINCAP").Total = mCPT.Cap1
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DINCAP").Total
                    ' With zero days in DINCAP the result is 0, since the product has no other
                    ' terms.
                    mCPT.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02B_IncapEG : " & err.Message)
            End Try
        End Function


        ''' <summary>
        ''' Sets concept 02C as a negative day-based amount, using the DIASM counter. A captured
        ''' Cap1 writes DIASM, and the calculated case reads it back, so a captured value survives
        ''' into any later calculated pass.
        ''' </summary>
        Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '02A faltas injustificadas          (02A) 
                '02B Incapacidad por E.G.    (02B) 
                '02C Incapacidad por maternidad     (02C)
                '02D Incapacidad por R.T.       (02D) 
                '02E Permiso sin sueldo                 (02E)
                '02F Permiso con sueldo                 (02F) 
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02C")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = mCPT.Cap1
                        ' Example: 7 days at a daily salary of 250 gives -1750.
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASM").Total
                    mCPT.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02C_IncapMaternidad : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02D as a negative day-based amount, reading and writing the day count in
        ''' the DIAST counter. Cap2 and Cap3 bypass the salary and sign rules and are stored as
        ''' entered.
        ''' </summary>
        Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '02A faltas injustificadas          (02A) 
                '02B Incapacidad por E.G.    (02B) 
                '02C Incapacidad por maternidad     (02C)
                '02D Incapacidad por R.T.       (02D) 
                '02E Permiso sin sueldo                 (02E)
                '02F Permiso con sueldo                 (02F) 
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02D")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = mCPT.Cap1
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIAST").Total
                    mCPT.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02D_IncapRT : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02E as a negative day-based amount with the DIASO counter. The captured
        ''' branch checks Cap1, then Cap2, then Cap3, and uses the first that is nonzero.
        ''' </summary>
        Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMpoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '02A faltas injustificadas          (02A) 
                '02B Incapacidad por E.G.    (02B) 
                '02C Incapacidad por maternidad     (02C)
                '02D Incapacidad por R.T.       (02D) 
                '02E Permiso sin sueldo                 (02E)
                '02F Permiso con sueldo                 (02F) 
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02E")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = mCPT.Cap1
                        ' Only a captured Cap1 updates DIASO; captured Cap2 or Cap3 amounts leave
                        ' the counter unchanged.
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0

                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASO").Total
                    mCPT.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02E_PermisoSolidario : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02F as a negative day-based amount with the DIASP counter. The calculated
        ''' case sets Cap1 to the DIASP days so the concept carries the count it was computed from.
        ''' </summary>
        Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMpoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '02A faltas injustificadas          (02A) 
                '02B Incapacidad por E.G.    (02B) 
                '02C Incapacidad por maternidad     (02C)
                '02D Incapacidad por R.T.       (02D) 
                '02E Permiso sin sueldo                 (02E)
                '02F Permiso con sueldo                 (02F)
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02F")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = mCPT.Cap1
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASP").Total
                    mCPT.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02F_PermisoSSueldo : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02G by charging each counted unit at a full daily salary, as a negative
        ''' amount. The DIASR counter holds the count, and captured Cap1 values replace it.
        ''' </summary>
        Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '2G Retardos (02G)
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02G")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = mCPT.Cap1
                        ' Example: Cap1 3 with SueldoDiario 320 stores 3 in DIASR and gives -960.
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASR").Total
                    mCPT.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02G_Retardos : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02H as a negative day-based amount through the DIASS counter. Captured Cap1
        ''' days are written there and the calculated case reads them back.
        ''' </summary>
        Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '2H Suspendido (02H)
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02H")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = mCPT.Cap1
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASS").Total
                    mCPT.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02H_Suspendido : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02I through the DIASC counter. Unlike the 02A–02H deductions, the product
        ''' of days and daily salary is not negated, so the amount is positive.
        ''' </summary>
        Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '2I Permiso con sueldo (02I)
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02I")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = mCPT.Cap1
                        ' Example: 2 days at 300 gives +600, the same magnitude a deduction
                        ' concept would subtract.
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASC").Total
                    mCPT.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02I_PermisoCSueldo : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 02P. Here a captured Cap1 is taken as the amount itself, not as days; Cap2
        ''' and Cap3 are ignored, and no counter is written. The calculated case pays the DPXP day
        ''' count at the daily salary as a positive amount.
        ''' </summary>
        Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                '2P Permiso por paternidad
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02P")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCPT.Total = mCPT.Cap1
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    ' DPXP is read but never written by this function, so its day count must be
                    ' set elsewhere.
                    mCPT.Cap1 = mCONCEPTOS("DPXP").Total
                    mCPT.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & err.Message)
            End Try
        End Function


        ''' <summary>
        ''' Sets concept 02J as a negative day-based amount through the DIASX counter, following the
        ''' same Cap1/Cap2/Cap3 priority as the other day concepts.
        ''' </summary>
        Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("02J")
                If mCPT.Capturado Then
                    If mCPT.Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = mCPT.Cap1
                        mCPT.Total = mCPT.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf mCPT.Cap2 <> 0 Then
                        mCPT.Total = mCPT.Cap2
                    ElseIf mCPT.Cap3 <> 0 Then
                        mCPT.Total = mCPT.Cap3
                    Else
                        mCPT.Total = 0
                    End If
                Else
                    mCPT.Cap1 = mCONCEPTOS("DIASX").Total
                    mCPT.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                mCPT.Exento = 0
                mCPT.Gravado = mCPT.Total - mCPT.Exento
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try
        End Function

#End Region

#Region "Ingresos Extras"
        ''' <summary>
        ''' Sets concept 03 without checking Capturado. It takes the first nonzero value among Cap1,
        ''' Cap2 and Cap3. When all three are 0, Total keeps its value from before the call, and
        ''' that value is still added to PGR1.
        ''' </summary>
        Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPOEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Priority order matters: if Cap1 and Cap2 are both nonzero, Cap2 is ignored.
                If mCPT("03").Cap1 <> 0 Then
                    mCPT("03").Total = mCPT("03").Cap1
                ElseIf mCPT("03").Cap2 <> 0 Then
                    mCPT("03").Total = mCPT("03").Cap2
                ElseIf mCPT("03").Cap3 <> 0 Then
                    mCPT("03").Total = mCPT("03").Cap3
                End If
                mCPT("PGR1").Total += mCPT("03").Total
                mCPT("03").Exento = 0
                mCPT("03").Gravado = mCPT("03").Total - mCPT("03").Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 04 from a count and a rate held in gPARAMS02.CuartosExtras. A captured
        ''' count is multiplied by the rate, and Cap2 is added as an amount. Otherwise
        ''' CLS_CALCULO.CalculoCuartosExtras returns a table, and its first row supplies the count
        ''' and total cost. The result is added to PGR1.
        ''' </summary>
        Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPOEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim dtReturn As New DataTable
                Dim mCPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim costoTotal As Double = 0
                Dim totalCuartos As Int32 = 0
                ' Total is cleared first, so a lookup that returns Nothing or raises an error
                ' leaves the concept at 0 rather than at a stale amount.
                mCPT("04").Total = 0
                If mCPT("04").Capturado Then
                    ' Example: Cap1 3 with a rate of 50 gives 150; Cap2 20 is then added for a
                    ' Total of 170.
                    mCPT("04").Total = mCPT("04").Cap1 * gPARAMS02.CuartosExtras
                    mCPT("04").Total += mCPT("04").Cap2
                Else
                    ' The lookup takes the trimmed company and worker keys, the period's start and
                    ' end dates, the rate, and the form key trimmed and uppercased.
                    dtReturn = CLS_CALCULO.CalculoCuartosExtras(mTRAB.ClaveCompania.Trim, mTRAB.Clave.Trim, mPRD.FechaInicial, mPRD.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Not dtReturn Is Nothing Then
                        ' An empty table skips the row read; costoTotal and totalCuartos stay 0,
                        ' so Cap1 and Total are both set to 0.
                        If dtReturn.Rows.Count > 0 Then
                            Dim dtrRow As DataRow
                            ' Only the first row is read; any further rows are ignored.
                            dtrRow = dtReturn.Rows(0)
                            ' DBNull columns become 0. IIf evaluates both of its arguments, but
                            ' the column is read only once per branch value and no conversion runs
                            ' on DBNull.
                            costoTotal = IIf(Not IsDBNull(dtrRow("COSTO_TOTAL")), dtrRow("COSTO_TOTAL"), 0)
                            totalCuartos = IIf(Not IsDBNull(dtrRow("TOTAL_CUARTOS")), dtrRow("TOTAL_CUARTOS"), 0)
                        End If
                        ' Cap1 is overwritten with the computed count, so the concept shows how
                        ' many units the cost covers.
                        mCPT("04").Cap1 = totalCuartos
                        mCPT("04").Total = costoTotal
                    End If
                End If
                ' The extra amount enters PGR1 whether it came from capture or from the lookup.
                mCPT("PGR1").Total += mCPT("04").Total
                mCPT("04").Exento = 0
                mCPT("04").Gravado = mCPT("04").Total - mCPT("04").Exento
            Catch err As Exception
                System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & err.Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
