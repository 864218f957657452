' Calculates one worker's payroll concepts for a period. Each public method reads and writes
' entries of the shared concept collection, looked up by code such as "01", "02A" or "04". The
' common pattern is that a concept flagged as captured takes its manual values Cap1, Cap2 and
' Cap3, checked in that order. Otherwise the method pulls a day count from a companion counter
' concept, multiplies it by the worker's daily salary, and stores that count back in Cap1.
' Earnings in the "01", "03" and "04" regions add their Total into the running "PGR1" total. Most
' absence concepts come out negative, and every method leaves Exento at 0 so that Gravado equals
' Total.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class ZENNOVEX_NBA_507 ': Implements I_FORMULARIO
        Dim OPERACION As String

#Region " _01_ "

        ''' <summary>
        ''' Works out base salary for concept "01" from days times daily salary. Captured with Cap1
        ''' as days: 7 days at a SueldoDiario of 300 gives 2100, and Total is stored as that amount.
        ''' Captured with Cap1 at 0: Cap2 is used as a direct amount. Otherwise Total is 0. Not
        ''' captured: the day count is copied from DVIG's Total. The result is added into PGR1, so
        ''' calling this twice for the same period counts the salary twice in PGR1.
        ''' </summary>
        Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                                 ByVal modo As String) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_01_Sueldo
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' Capturado means the concept was entered by hand, so its Cap fields
                            ' take priority over any derived day count.
                            If .Item("01").Capturado Then
                                If .Item("01").Cap1 <> 0 Then
                                    ' DNOM is overwritten here with "=". p_02_SeptimoDia later
                                    ' adds its days to DNOM with "+=", so this method must run
                                    ' before p_02_SeptimoDia or the seventh-day days are lost from
                                    ' DNOM.
                                    .Item("DNOM").Total = .Item("01").Cap1
                                    ' Cap1 is treated as a number of days here, so Total is in
                                    ' currency: days multiplied by SueldoDiario.
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                Else
                                    ' With no day count, Cap2 is taken as an amount already in
                                    ' currency and is not multiplied by the salary.
                                    If .Item("01").Cap2 <> 0 Then
                                        .Item("01").Total = .Item("01").Cap2
                                    Else
                                        .Item("01").Total = 0
                                    End If
                                End If
                            Else
                                ' Whether or not DVIG itself was captured, its Total supplies the
                                ' day count. Cap1 is rewritten so the stored concept shows the
                                ' days that were used.
                                If .Item("DVIG").Capturado Then
                                    .Item("01").Cap1 = .Item("DVIG").Total
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                Else
                                    .Item("01").Cap1 = .Item("DVIG").Total
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If
                            End If

                            ' Exento is forced to 0 so the whole Total is taxable. Gravado = Total
                            ' - 0.
                            .Item("01").Exento = 0
                            .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                            ' PGR1 is a running total shared with p_01A, p_01B, p_03 and p_04. It
                            ' is only ever added to, never reset, in this class, so the caller has
                            ' to start it at the right value before the run.
                            .Item("PGR1").Total += .Item("01").Total
                        End With
                    End With
                End With

            Catch ex As Exception
                ' Any exception, for example a missing key in the collection, is shown to the user
                ' and swallowed. Totals already written before the failure stay as they were, and
                ' the function returns Nothing.
                MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fees concept "01A": a captured Cap1 is used as the amount as it stands. Otherwise the
        ''' worker's SueldoMensual is used, not a daily-rate product. Either way the value goes into
        ''' PGR1.
        ''' </summary>
        Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_01A_Honorarios
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("01A").Capturado Then
                            .Item("01A").Total = .Item("01A").Cap1
                        Else
                            .Item("01A").Total = mTRABAJADOR.SueldoMensual
                        End If

                        ' PGR1 is added before Exento and Gravado are set. Both reads use Total
                        ' only, so swapping this order would not change the result.
                        .Item("PGR1").Total += .Item("01A").Total

                        .Item("01A").Exento = 0
                        .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept "01B" only changes Total when it is captured, taking Cap1 as the amount. When it
        ''' is not captured, whatever Total the collection already holds is kept and still added
        ''' into PGR1.
        ''' </summary>
        Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_01B_HonorariosAsimilables
            Try
                With mCONCEPTOS

                    If .Item("01B").Capturado Then
                        .Item("01B").Total = .Item("01B").Cap1
                    End If

                    .Item("PGR1").Total += .Item("01B").Total

                    .Item("01B").Exento = 0
                    ' Gravado mirrors Total because Exento is fixed at 0, even when Total kept its
                    ' previous value.
                    .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try
        End Function

#End Region

#Region " dias significativos "

        ''' <summary>
        ''' Seventh-day pay for concept "02". When captured, Cap1 is a day count that is paid at
        ''' SueldoDiario and also recorded in DNOM (added) and SEPD (replaced). Cap2 or Cap3 are
        ''' taken as direct amounts. When not captured, the days come from SEPD, read from Cap1 or
        ''' Total depending on the PagoVigencia parameter. This concept is not added into PGR1.
        ''' </summary>
        Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02_SeptimoDia
            Try

                With mCONCEPTOS

                    ' Inside this nested With, a bare ".Item" would resolve against the "02"
                    ' concept rather than the collection, so the collection is named explicitly as
                    ' mCONCEPTOS.
                    With .Item("02")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                                ' Adding rather than assigning lets DNOM hold salary days already
                                ' set by p_01_Sueldo plus these seventh days. For example, 6 + 1 =
                                ' 7.
                                mCONCEPTOS.Item("DNOM").Total += .Cap1
                                mCONCEPTOS.Item("SEPD").Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            '********VIGENCIA real 30/05/2019
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' With PagoVigencia equal to "NO", the day count comes from SEPD's
                                ' Cap1. Any other value, including an empty setting, uses SEPD's
                                ' Total instead.
                                .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                            Else
                                .Cap1 = mCONCEPTOS.Item("SEPD").Total
                            End If
                            ' Example: 1 seventh day at a SueldoDiario of 300 gives a Total of
                            ' 300.
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                    End With

                    .Item("02").Exento = 0
                    .Item("02").Gravado = .Item("02").Total - .Item("02").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Unexcused absences, concept "02A", come out as a negative amount. When captured, Cap1 is
        ''' a day count that is also written to DIASF. When not captured, DIASF's Total supplies the
        ''' days. Cap2 and Cap3 are copied with the sign the user entered, so a captured amount has
        ''' to be entered negative to act as a deduction.
        ''' </summary>
        Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02A_FaltaInjust
            Try
                With mCONCEPTOS

                    With .Item("02A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                mCONCEPTOS.Item("DIASF").Total = .Cap1
                                ' Multiplying by -1 turns the days into a deduction. For example,
                                ' 2 days at 300 gives -600.
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' Cap1 is refreshed from DIASF so the stored concept records the days
                            ' actually charged.
                            .Cap1 = mCONCEPTOS.Item("DIASF").Total

                            If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                                .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1)
                            Else
                                .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                            End If

                        End If
                    End With

                    ' Gravado is left negative here because Exento is 0, so the deduction lowers
                    ' the taxable figure when concepts are added together.
                    .Item("02A").Exento = 0
                    .Item("02A").Gravado = .Item("02A").Total - .Item("02A").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Illness incapacity, concept "02B", follows the same captured/uncaptured pattern as the
        ''' other absence concepts, using DINCAP as its day counter. mCONCEPTO holds the collection
        ''' item, so changes made through it are seen by anything that later reads "02B".
        ''' </summary>
        Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02B_IncapEG
            Try
                With mCONCEPTOS

                    ' A local variable is used instead of a nested With, so ".Item" inside this
                    ' block still means the collection.
                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02B")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DINCAP").Total = mCONCEPTO.Cap1
                            ' Captured days are stored in DINCAP and charged negative. For
                            ' example, 3 days at 250 gives -750.
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DINCAP").Total
                        ' When not captured, DINCAP's Total must already be filled before this
                        ' runs. If it is still 0, the concept comes out as 0.
                        mCONCEPTO.Total = (.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1)
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02B_IncapEG : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Maternity incapacity, concept "02C", uses DIASM as its counter. Captured days are
        ''' written to DIASM, and either path charges days × SueldoDiario as a negative amount. Cap2
        ''' and Cap3 are taken as typed.
        ''' </summary>
        Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02C_IncapMaternidad
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02C")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIASM").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASM").Total
                        ' For example, DIASM at 4 with a SueldoDiario of 200 gives -800. Cap1 is
                        ' set from DIASM first so the days stay visible on the concept.
                        mCONCEPTO.Total = .Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Work-risk incapacity, concept "02D", keyed to the DIAST counter. A captured Cap1 day
        ''' count is pushed into DIAST. Otherwise DIAST's Total is pulled back into Cap1, and both
        ''' cases charge a negative days × daily salary.
        ''' </summary>
        Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02D_IncapRT
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02D")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIAST").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIAST").Total
                        ' Zero days in DIAST gives a Total of 0, not an error.
                        mCONCEPTO.Total = .Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02D_IncapRT : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Solidarity leave, concept "02E", with DIASO as its counter. It is deducted like the
        ''' other unpaid absences: days × SueldoDiario × -1. Captured Cap2 or Cap3 amounts override
        ''' it unchanged.
        ''' </summary>
        Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02E_PermisoSolidario
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02E")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIASO").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASO").Total
                        ' For example, DIASO at 2 with a daily salary of 300 gives -600.
                        mCONCEPTO.Total = .Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unpaid leave, concept "02F", using DIASP as its counter. The captured day count is
        ''' written to DIASP and charged negative. Uncaptured runs read DIASP's Total.
        ''' </summary>
        Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02F_PermisoSSueldo
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02F")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIASP").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASP").Total
                        ' For example, 1 day at 300 gives -300, so this reduces pay rather than
                        ' adding to PGR1.
                        mCONCEPTO.Total = .Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Late arrivals, concept "02G", with DIASR as its counter. Each counted unit is charged as
        ''' a full daily salary, negative.
        ''' </summary>
        Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02G_Retardos
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02G")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            ' The counter is replaced with the captured value, not added to, so
                            ' any earlier count in DIASR is discarded.
                            .Item("DIASR").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASR").Total
                        ' For example, DIASR at 3 with a SueldoDiario of 150 gives -450.
                        mCONCEPTO.Total = .Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Suspension, concept "02H", keyed to DIASS. Days come from Cap1 when captured, otherwise
        ''' from DIASS, and are charged as a negative amount at the daily salary.
        ''' </summary>
        Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02H_Suspendido
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02H")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIASS").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASS").Total
                        ' A fractional day count carries straight through. For example, 0.5 days
                        ' at 300 gives -150.
                        mCONCEPTO.Total = .Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Paid leave, concept "02I", keyed to DIASC. Unlike the other leave concepts it has no -1
        ''' factor, so the result is a positive amount. For example, 3 days at 300 gives 900. It is
        ''' still not added into PGR1.
        ''' </summary>
        Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02I_PermisoCSueldo
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02I")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIASC").Total = mCONCEPTO.Cap1
                            ' Positive because this leave is paid. Compare with
                            ' p_02F_PermisoSSueldo, which charges the same days negatively.
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASC").Total
                        mCONCEPTO.Total = .Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Paternity leave, concept "02P". When captured, Cap1 is taken as an amount, not a day
        ''' count, and the DPXP counter is not updated. Cap2 and Cap3 are ignored. When not
        ''' captured, DPXP's Total is the day count, paid positive at the daily salary. For example,
        ''' 5 days at 300 gives 1500.
        ''' </summary>
        Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02P_PermisoPaternidad
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02P")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' DPXP must already hold the day count. Cap1 is overwritten so the concept
                        ' records the days used.
                        mCONCEPTO.Cap1 = .Item("DPXP").Total
                        mCONCEPTO.Total = .Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Vacation-rest days, concept "02J", with DIASX as the counter. They are charged negative
        ''' like the other absences, and captured Cap2 or Cap3 amounts are kept as entered.
        ''' </summary>
        Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_02J_DescansoXVac
            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = .Item("02J")

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            .Item("DIASX").Total = mCONCEPTO.Cap1
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        mCONCEPTO.Cap1 = .Item("DIASX").Total
                        ' For example, DIASX at 6 with a SueldoDiario of 300 gives -1800.
                        mCONCEPTO.Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try
        End Function

#End Region

#Region " _03_ "

        ''' <summary>
        ''' Commissions, concept "03", do not check Capturado. The first non-zero of Cap1, Cap2 and
        ''' Cap3 becomes Total. If all three are 0, Total keeps whatever value it already had. The
        ''' result is always added into PGR1.
        ''' </summary>
        Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_03_Comisiones
            Try
                With mCONCEPTOS

                    ' ElseIf means a non-zero Cap1 wins even when Cap2 or Cap3 are also filled.
                    ' For example, Cap1 = 0 and Cap2 = 500 gives a Total of 500.
                    If .Item("03").Cap1 <> 0 Then
                        .Item("03").Total = .Item("03").Cap1
                    ElseIf .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    ElseIf .Item("03").Cap3 <> 0 Then
                        .Item("03").Total = .Item("03").Cap3
                    End If

                    .Item("PGR1").Total += .Item("03").Total

                    .Item("03").Exento = 0
                    .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)

            End Try
        End Function

#End Region

#Region " _04_ "

        ''' <summary>
        ''' Extra rooms, concept "04". Total is reset to 0 first. When captured: Cap1 rooms × the
        ''' CuartosExtras rate + Cap2. Otherwise a database calculation returns the room count and
        ''' cost for the period. The result is added into PGR1.
        ''' </summary>
        Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ZALBENO.CALCULO.FORMULAS.I_FORMULARIO.p_04_CuartosExtras
            ' Tabla starts as an empty table and is replaced by the calculation's result only on
            ' the uncaptured path.
            Dim Tabla As New DataTable
            Try

                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS

                            Dim row As DataRow
                            Dim Total_Costo As Double = 0
                            Dim Total_Cuartos As Integer = 0

                            ' The reset keeps the value from piling up over repeated runs and
                            ' leaves 0 when the lookup returns Nothing.
                            .Item("04").Total = 0

                            If mCONCEPTOS.Item("04").Capturado Then
                                ' For example, Cap1 = 4 rooms at a CuartosExtras rate of 50, plus
                                ' Cap2 = 20, gives 220. Cap2 acts as an extra amount added to the
                                ' computed cost.
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                                mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                            Else
                                ' Keys are trimmed and the form key is uppercased before the call,
                                ' so stray spaces or lowercase letters in the stored values do not
                                ' change which rows the calculation selects.
                                Tabla = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim,
                                                                         mTRABAJADOR.Clave.Trim,
                                                                         mPERIODO.FechaInicial,
                                                                         mPERIODO.FechaFinal,
                                                                         LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.CuartosExtras,
                                                                         LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)

                                ' A Nothing result skips the block, so Cap1 is left as it was and
                                ' Total stays 0.
                                If Not Tabla Is Nothing Then
                                    ' Only the first row is read. If the table has no rows, the
                                    ' two locals keep their 0 starting values and both Cap1 and
                                    ' Total are set to 0.
                                    If Tabla.Rows.Count > 0 Then
                                        row = Tabla.Rows(0)
                                        ' A DBNull column is replaced by 0 before conversion,
                                        ' because CDbl and CInt would throw on DBNull. CInt rounds
                                        ' halves to even, so 2.5 becomes 2.
                                        Total_Costo = CDbl(IIf(Not IsDBNull(row.Item("COSTO_TOTAL")), row.Item("COSTO_TOTAL"), 0))
                                        Total_Cuartos = CInt(IIf(Not IsDBNull(row.Item("TOTAL_CUARTOS")), row.Item("TOTAL_CUARTOS"), 0))
                                    End If
                                    mCONCEPTOS.Item("04").Cap1 = Total_Cuartos
                                    mCONCEPTOS.Item("04").Total = Total_Costo
                                End If
                            End If
                            ' The room cost joins PGR1 after it is final, including the 0 left
                            ' when the lookup returns nothing.
                            .Item("PGR1").Total += .Item("04").Total

                            .Item("04").Exento = 0
                            .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                        End With
                    End With
                End With

            Catch ex As Exception
                ' Errors, including a missing COSTO_TOTAL or TOTAL_CUARTOS column, are shown and
                ' swallowed. Total may then be left at the 0 set earlier, and PGR1 is not
                ' increased.
                MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            End Try
        End Function

#End Region

    End Class

End Namespace
