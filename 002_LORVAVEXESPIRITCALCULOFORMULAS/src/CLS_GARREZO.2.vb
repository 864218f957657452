' Computes the per-period amounts of payroll earning concepts for one worker. Each method reads
' the captured inputs Cap1 to Cap3 of its concept key in the concept collection and writes back
' Total, Exento and Gravado. Most methods also add their amount into the shared PGR1 concept, so
' running one twice on the same collection counts it twice. Exempt portions go to EXEN, EX19 or
' EX21, with caps taken from gPARAMS02's UMA or minimum-wage daily values. The vacation methods
' pass days through the DVAC concept, and the proportional vacation premium reads the totals of
' concepts 20 and 20A, so those must run before it.
#Region " IMPORTACIONES "
Imports LORVAVEX.ESPIRIT
Imports System.Math
Imports System.Windows.Forms
Imports Procnasa.ConexionBD
Imports MinetraLogic
Imports MinetraCore
#End Region

Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

#Region " GRATIFICACIONES "
    ''' <summary>
    ''' Pays concept 13 as days times daily salary plus a flat amount, and treats all of it as
    ''' taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCP = mCONCEPTOS

                ' Cap1 is days and Cap2 a fixed amount, for example 3 days at SueldoDiario 500
                ' plus Cap2 100 gives 1600.
                mCP("13").Total = mCP("13").Cap1 * .SueldoDiario + mCP("13").Cap2

                ' PGR1 accumulates across concepts, so it must be cleared by the caller before a
                ' new calculation, or the amount is added again.
                mCP("PGR1").Total += mCP("13").Total

                ' With no exemption, Gravado always equals Total.
                mCP("13").Exento = 0
                mCP("13").Gravado = mCP("13").Total - mCP("13").Exento

            End With

        Catch ex As Exception
            ' Any failure, such as a concept key missing from the collection, is shown in a
            ' message box and swallowed. Values already written before the failure stay in the
            ' collection.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 13A is a flat amount taken from the first nonzero capture field, fully taxable.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Cap1 wins over Cap2, and Cap2 wins over Cap3. If all three are zero, Total keeps
                ' whatever value it already held, and that value is still added to PGR1 below.
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region " RETROACTIVOS "
    ''' <summary>
    ''' Splits a retroactive payment into a taxable part (Cap1) and an exempt part (Cap2), and sends
    ''' each to its own accumulator.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTotalACCS As Double
                Dim mTotalEXEN As Double

                ' A zero capture leaves the local at its Double default of 0, so Total is simply
                ' Cap1 plus Cap2.
                If .Item("14").Cap1 <> 0 Then mTotalACCS = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then mTotalEXEN = .Item("14").Cap2

                .Item("14").Total = mTotalACCS + mTotalEXEN

                ' Only the taxable part goes into PGR1, and the exempt part goes to EXEN. With
                ' Cap1 1000 and Cap2 200, PGR1 gains 1000, EXEN gains 200 and Total is 1200.
                .Item("PGR1").Total += mTotalACCS
                .Item("EXEN").Total += mTotalEXEN

                .Item("14").Exento = mTotalEXEN
                .Item("14").Gravado = mTotalACCS

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region " TURNOS DOBLES "
    ''' <summary>
    ''' Concept 15 pays each double shift at twice the daily salary, fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Both branches give the same result for a zero Cap1. A captured concept with Cap1
                ' 0 is explicitly set to 0. Otherwise 2 shifts at SueldoDiario 400 give 2 × 800 =
                ' 1600.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region " COMPENSACIONES "
    ''' <summary>
    ''' Concept 16 uses the same days-times-salary-plus-flat formula as concept 13, fully taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS

                mCP("16").Total = mCP("16").Cap1 * .SueldoDiario + mCP("16").Cap2

                mCP("PGR1").Total += mCP("16").Total

                mCP("16").Exento = 0
                mCP("16").Gravado = mCP("16").Total - mCP("16").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 16A takes Cap1 as a ready amount, with no salary factor, and is fully taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS

                mCP("16A").Total = mCP("16A").Cap1

                mCP("PGR1").Total += mCP("16A").Total

                mCP("16A").Exento = 0
                mCP("16A").Gravado = mCP("16A").Total - mCP("16A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 16B takes Cap1 as a ready amount and is fully taxable, like 16A.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS

                mCP("16B").Total = mCP("16B").Cap1

                mCP("PGR1").Total += mCP("16B").Total

                mCP("16B").Exento = 0
                mCP("16B").Gravado = mCP("16B").Total - mCP("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region " DESCANSO "
    ''' <summary>
    ''' Concept 17 pays rest days worked at double daily salary plus a flat Cap2, then exempts half
    ''' of the total up to a cap in daily bases.
    ''' </summary>
    Public Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS
                Dim mPER = mPERIODO

                ' AplicaUma must equal the exact text SI to use the UMA daily value. Any other
                ' value falls back to SalarioMinimoDf.
                Dim mUMA As Double = IIf(mCP("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' For example, Cap1 1 day at SueldoDiario 400 with Cap2 0 gives 800.
                mCP("17").Total = ((mCP("17").Cap1 * .SueldoDiario) * 2) + mCP("17").Cap2


                ' The whole Total, exempt part included, goes into PGR1 before the exemption is
                ' worked out.
                mCP("PGR1").Total += mCP("17").Total

                mCP("17").Exento = 0

                ' Fewer than 2 days caps the exemption at 5 daily bases, otherwise at 10. Exento
                ' is half the total, limited to that cap.
                If mCP("17").Cap1 < 2 Then
                    ' Continuing the example with a base of 100: half of 800 is 400, which is
                    ' under the cap of 500, so Exento is 400 and Gravado is 400.
                    If (mCP("17").Total / 2) > (mUMA * 5) Then
                        mCP("17").Exento = (mUMA * 5)
                    Else
                        mCP("17").Exento = (mCP("17").Total / 2)
                    End If
                Else
                    If (mCP("17").Total / 2) > (mUMA * 10) Then
                        mCP("17").Exento = (mUMA * 10)
                    Else
                        mCP("17").Exento = (mCP("17").Total / 2)
                    End If
                End If

                ' Gravado is whatever remains after the capped exemption.
                mCP("17").Gravado = mCP("17").Total - mCP("17").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region " PRIMA DOMINICAL "
    ''' <summary>
    ''' Concept 19 is the Sunday premium, with exempt part copied into EX19. This variant never
    ''' touches PGR1 or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS
                Dim mPER = mPERIODO

                ' Nothing is computed unless a day count is captured or the concept is flagged
                ' Capturado. A flagged concept with both counts zero falls through both inner
                ' branches unchanged.
                If mCP("19").Cap1 <> 0 Or mCP("19").Cap2 <> 0 Or mCP("19").Capturado Then
                    ' Cap2 takes priority and skips the worker-level exclusions checked under
                    ' Cap1.
                    If mCP("19").Cap2 <> 0 Then
                        ' For example, 2 Sundays at SueldoDiario 400 with a PrimaDominical factor
                        ' of 0.25 give 200.
                        mCP("19").Total = mCP("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical

                        Dim mUMA As Double = IIf(mCP("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The exemption is one base per Sunday. With a base of 100 and 2 Sundays
                        ' the cap is 200, so the 200 above is fully exempt.
                        If mCP("19").Total > (mUMA * mCP("19").Cap2) Then
                            mCP("EX19").Total = (mUMA * mCP("19").Cap2)
                            mCP("19").Exento = (mUMA * mCP("19").Cap2)
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        Else
                            mCP("EX19").Total = mCP("19").Total
                            mCP("19").Exento = mCP("19").Total
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        End If
                    ElseIf mCP("19").Cap1 <> 0 Then
                        ''***********************************
                        ''   TIPO DE TRABAJADOR
                        ''   NoPagaPrimaDominicalTT
                        ''   NoPagaPrimaDominicalDepto
                        ''   NoPagaPrimaDominicalPuesto
                        ''***********************************

                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & .TipoTrabajador.Trim & ",") <> 0 Then
                            ' Worker types, departments and positions are matched inside
                            ' comma-delimited lists by wrapping the key in commas. The parameter
                            ' list needs leading and trailing commas for its first and last
                            ' entries to match. A match clears Capturado and leaves Total as it
                            ' was.
                            mCP("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & .ClaveDepartamento.Trim & ",") <> 0 Then
                            mCP("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & .ClavePuesto.Trim & ",") <> 0 Then
                            mCP("19").Capturado = False
                            Exit Function
                        ' A worker whose regular rest day is DOMINGO gets no Sunday premium
                        ' through the Cap1 path.
                        ElseIf .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then
                            mCP("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and per-Sunday cap as the Cap2 path, using Cap1 as the
                        ' Sunday count.
                        mCP("19").Total = mCP("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical

                        Dim mUMA As Double = IIf(mCP("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCP("19").Total > (mUMA * mCP("19").Cap1) Then
                            mCP("EX19").Total = (mUMA * mCP("19").Cap1)
                            mCP("19").Exento = (mUMA * mCP("19").Cap1)
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        Else
                            mCP("EX19").Total = mCP("19").Total
                            mCP("19").Exento = mCP("19").Total
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        End If

                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant of the Sunday premium that uses only Cap1, sends the taxable excess to PGR1 and adds
    ''' the exempt part to EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS
                Dim mPER = mPERIODO

                ' Capturado with Cap1 zero enters this block but computes nothing.
                If mCP("19").Cap1 <> 0 Or mCP("19").Capturado Then
                    If mCP("19").Cap1 <> 0 Then
                        mCP("19").Total = mCP("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical

                        Dim mUMA As Double = IIf(mCP("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCP("19").Total > (mUMA * mCP("19").Cap1) Then
                            mCP("EX19").Total = (mUMA * mCP("19").Cap1)
                            ' Only the part above the cap reaches PGR1. A fully exempt premium
                            ' adds nothing there.
                            mCP("PGR1").Total += (mCP("19").Total - (mUMA * mCP("19").Cap1))
                            mCP("19").Exento = (mUMA * mCP("19").Cap1)
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        Else
                            mCP("EX19").Total = mCP("19").Total
                            mCP("19").Exento = mCP("19").Total
                            mCP("19").Gravado = mCP("19").Total - mCP("19").Exento
                        End If

                    End If

                End If
                ' This runs even when no branch above computed anything, so EX19's existing Total
                ' is added to EXEN in that case too.
                mCP("EXEN").Total += mCP("EX19").Total


            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " + ex.Message)
        End Try
    End Function

#End Region

#Region " VACACIONES "
    ''' <summary>
    ''' Concept 20 pays vacation days at daily salary, taking days from the first nonzero capture
    ''' field or, failing that, from days carried in DVAC.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCP = mCONCEPTOS

                ' Only a Cap1 capture records its days into DVAC (both Cap1 and Total). Cap2 and
                ' Cap3 pay without recording the days.
                If mCP("20").Cap1 <> 0 Then
                    '********************************************
                    '** PAGO POR DIAS DEL CONCEPTO 20 VACACIONES
                    mCP("20").Total = mCP("20").Cap1 * .SueldoDiario
                    '********************************************
                    '** GUARDA CANTIDAD DEL CONCEPTO 20 VACACIONES
                    mCP("DVAC").Cap1 = mCP("20").Cap1
                    ' DVAC Total holds a day count, not money, and the fallback branch below and
                    ' concept 20A read it as days.
                    mCP("DVAC").Total = mCP("DVAC").Cap1
                    '********************************************
                ElseIf mCP("20").Cap2 <> 0 Then
                    mCP("20").Total = mCP("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf mCP("20").Cap3 <> 0 Then
                    mCP("20").Total = mCP("20").Cap3 * mTRABAJADOR.SueldoDiario
                Else
                    '********************************************
                    '** VERIFICA QUE SE TRAIGA EL CONCEPTO DVAC
                    '** VIENE DE LA QUINCENA ANTERIOR
                    '********************************************
                    If mCP("DVAC").Total > 0 Then
                        ' Carried days are paid at the current salary and written into Cap1. The
                        ' proportional premium then sees them as days, for example 5 carried days
                        ' at 400 give 2000.
                        mCP("20").Total = .SueldoDiario * mCP("DVAC").Total
                        mCP("20").Cap1 = mCP("DVAC").Total
                    End If
                    '********************************************
                End If

                ' Concept 20 is fully taxable and all of it is added to PGR1.
                mCP("PGR1").Total += mCP("20").Total

                mCP("20").Exento = 0

                mCP("20").Gravado = mCP("20").Total - mCP("20").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 20A pays untaken vacation days at daily salary, either from its own capture or from
    ''' the days carried in DVAC.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured 20A overwrites DVAC Cap1 with its own day count, including zero.
                If mCONCEPTOS("20A").Capturado Then
                    If mCONCEPTOS("20A").Cap1 <> 0 Then
                        mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DVAC").Cap1 = mCONCEPTOS("20A").Cap1
                    Else
                        mCONCEPTOS("20A").Total = 0
                        mCONCEPTOS("DVAC").Cap1 = mCONCEPTOS("20A").Cap1
                    End If
                Else
                    ' Without a capture, the days come from DVAC Total and are stored into Cap1 so
                    ' the premium can add them up.
                    mCONCEPTOS("20A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVAC").Total
                    mCONCEPTOS("20A").Cap1 = mCONCEPTOS("DVAC").Total
                End If

                ' Concept 20A is fully taxable and all of it is added to PGR1.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("20A").Total
                mCONCEPTOS("20A").Exento = 0
                mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function
#End Region

#Region " PRIMA VACACIONAL "
    ''' <summary>
    ''' Picks the vacation premium method from gPARAMS02.TipoPrimaVacacional. P runs the
    ''' proportional routine, A runs the anniversary routine, and any other value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        If gPARAMS02.TipoPrimaVacacional = "P" Then ''Tipo, Proporcional
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR,
                                             mPERIODO,
                                             mCONCEPTOS,
                                             mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then ''Tipo, Aniversario
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR,
                                             mPERIODO,
                                             mCONCEPTOS,
                                             mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation premium (concept 21) and its exemption. The yearly cap is 15 daily
    ''' bases, drawn down by the exemption already used this year when annual data is supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mCP = mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mPV As CLS_CONCEPTO
                        ' The cap is 15 times the chosen daily base, for example 15 × 100 = 1500.
                        Dim mUMA As Double = IIf(mCP("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
                        Dim mExencion As Double
                        '******************************
                        If mCP("21").Capturado Then
                            ' Captured inputs are tried in order: Cap1 days at 25 percent of daily
                            ' salary, Cap2 a fixed amount, then Cap3 a percentage of the 20 and
                            ' 20A totals.
                            If mCP("21").Cap1 <> 0 Then
                                mCP("21").Total = (((mCP("21").Cap1 * mTRABAJADOR.SueldoDiario)) * 0.25)
                            ElseIf mCP("21").Cap2 <> 0 Then
                                mCP("21").Total = mCP("21").Cap2
                            ElseIf mCP("21").Cap3 <> 0 Then
                                mCP("21").Total = ((mCP("20").Total + mCP("20A").Total) * (mCP("21").Cap3 / 100))
                            Else
                                mCP("21").Total = 0
                            End If
                        Else
                            ' Uncaptured, the premium is 25 percent of the vacation pay already
                            ' computed, so 20 and 20A must run first. For example, 6000 plus 0
                            ' gives 1500, and Cap1 becomes the summed days.
                            mCP("21").Total = ((mCP("20").Total + mCP("20A").Total) * 0.25)
                            mCP("21").Cap1 = (mCP("20").Cap1 + mCP("20A").Cap1)
                        End If

                        '*****************************************************
                        ''' PRIMA VACACIONAL
                        mCP("EX21").Total = 0
                        ' EX21 was zeroed just above, so a zero or negative premium leaves no
                        ' exemption and Exento and Gravado untouched.
                        If mCP("21").Total > 0 Then
                            '*****************************************************
                            ''' CALCULO DE EXENCION ANUAL
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                ' Annual path: the exemption still available is the yearly cap
                                ' minus the EX21 amount accumulated this year. At the start of the
                                ' year the full cap applies.
                                mPV = mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    mExencion = mUMA
                                ElseIf mUMA.ToString = mPV.AcumuladoAnual.ToString Then
                                    mExencion = 0
                                Else
                                    mExencion = mUMA - mPV.AcumuladoAnual
                                End If
                                ' If more than the cap has accumulated, the remainder is clamped
                                ' to zero instead of going negative.
                                If mExencion < 0 Then mExencion = 0

                                '*****************************************
                                If mExencion > mCP("21").Total Then
                                    mCP("EX21").Total = mCP("21").Total
                                    mCP("21").Exento = mCP("21").Total
                                    mCP("21").Gravado = mCP("21").Total - mCP("21").Exento
                                Else
                                    If mExencion > 0 Then
                                        mCP("EX21").Total = mExencion
                                        mCP("21").Exento = mExencion
                                        mCP("21").Gravado = mCP("21").Total - mCP("21").Exento
                                    Else
                                        mCP("EX21").Total = 0
                                        mCP("21").Exento = 0
                                        mCP("21").Gravado = mCP("21").Total - mCP("21").Exento
                                    End If
                                End If
                            Else
                                ' Without annual data the full cap applies to this period alone,
                                ' and only the excess over it goes into PGR1. The annual path
                                ' above adds nothing to PGR1.
                                If mCP("21").Total > mUMA And mCP("21").Total > 0 Then
                                    mCP("EX21").Total = mUMA
                                    mCP("PGR1").Total += (mCP("21").Total - mUMA)
                                    mCP("21").Total = mCP("21").Total
                                    mCP("21").Exento = mUMA
                                    mCP("21").Gravado = mCP("21").Total - mCP("21").Exento
                                Else
                                    mCP("EX21").Total = mCP("21").Total
                                    mCP("21").Exento = mCP("21").Total
                                    mCP("21").Gravado = mCP("21").Total - mCP("21").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' As in the other methods, an exception is reported and the concept values keep
            ' whatever was written before it.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
#End Region
End Class
