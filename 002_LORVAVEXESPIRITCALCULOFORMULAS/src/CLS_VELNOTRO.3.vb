' Computes one worker's payroll perception concepts for a period. Each method reads the captured
' inputs of a concept (Capturado, Cap1, Cap2, Cap3) from the concept collection passed in, keyed
' by code. It derives that concept's Total, splits it into Exento and Gravado, and adds amounts
' into shared accumulator entries such as PGR1, EXEN, EX10, EX17, EX18, EX19 and EX21. The
' collection is the only shared state: some methods read entries that others write (10C reads the
' Exento of 10, 17 and 18; 21 reads what 20A stores in 21), so call order changes results. Each
' method catches its own exceptions and shows them in a message box, keeping any writes made
' before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CalculosDB.CalculosDB
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_VELNOTRO : Implements I_FORMULARIO

#Region "Percepciones"

#Region "Horas extras"
    ''' <summary>
    ''' Only acts when 10C is captured, so a non-captured 10C keeps its prior Total, Exento and
    ''' Gravado. The exemption limit is five times the minimum wage from GetSalarioMinimo_. The
    ''' exempt part is the whole amount for minimum-wage earners, otherwise half the Total capped at
    ''' that limit. Example: Cap1 = 3, SueldoDiario = 700 gives 3 * 100 * 2 = 600; with a minimum of
    ''' 200 the limit is 1000, so 600 / 2 = 300 is Exento and 300 is Gravado.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'ESTABLECE EL VALOR DEL CONCEPTO 10C
        Try
            With Me
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                '*********************************************************
                'Tiempo extra
                If cTMP("10C").Capturado = True Then
                    ' Cap1 is multiplied by one seventh of the daily wage and then doubled. Exento
                    ' and Gravado are zeroed first so a zero Total leaves no stale split.
                    cTMP("10C").Total = cTMP("10C").Cap1 * (mTRA.SueldoDiario / 7) * 2
                    cTMP("10C").Exento = 0
                    cTMP("10C").Gravado = 0

                    'calculo el lim de exencion
                    Dim SALMIN As Double
                    Dim LimDeExencion As Double
                    Dim nt As Double

                    ' The minimum wage depends on both worker and period, so it is fetched here
                    ' rather than once per class.
                    SALMIN = GetSalarioMinimo_(mTRA, mPER)
                    LimDeExencion = SALMIN * 5

                    If cTMP("10C").Total <> 0 Then
                        ' A daily wage at or below the minimum makes the whole amount Exento,
                        ' skipping the half-and-limit rule and the combined check below.
                        If mTRA.SueldoDiario <= SALMIN Then
                            cTMP("10C").Exento = cTMP("10C").Total
                            cTMP("10C").Gravado = 0
                        Else
                            ' The exempt share is half the Total, up to the limit; anything above
                            ' the limit goes to Gravado.
                            If cTMP("10C").Total / 2 <= LimDeExencion Then
                                cTMP("10C").Exento = cTMP("10C").Total / 2
                                cTMP("10C").Gravado = cTMP("10C").Total / 2
                            Else
                                cTMP("10C").Exento = LimDeExencion
                                cTMP("10C").Gravado = cTMP("10C").Total - LimDeExencion
                            End If
                            With Me
                                ' Reads the Exento already stored on concepts 10, 17 and 18, so
                                ' the outcome depends on those having been computed earlier in the
                                ' same run.
                                nt = cTMP("10").Exento + cTMP("17").Exento + cTMP("18").Exento
                            End With
                            'Si el limite de exencion del trabajador es mayor que la exencion permitida, se toma el exento del igualando
                            If nt > LimDeExencion Then
                                cTMP("10C").Exento = 0
                                cTMP("10C").Gravado = cTMP("10C").Total - cTMP("10C").Exento
                            End If
                        End If
                        ' These are running sums. They only grow when Total is nonzero, and they
                        ' add whatever Exento ended up as after the combined check.
                        cTMP("EX10").Total += cTMP("10C").Exento
                        cTMP("EXEN").Total += cTMP("10C").Exento
                    End If
                End If

                '*********************************************************

            End With
        Catch EX As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & EX.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Total comes straight from Cap1 when captured; otherwise the existing Total is kept. It
    ''' always adds Total to PGR1 and is fully Gravado.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 12
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If cTMP("12").Capturado = True Then
                    cTMP("12").Total = cTMP("12").Cap1
                End If
                cTMP("PGR1").Total += cTMP("12").Total
                cTMP("12").Exento = 0
                cTMP("12").Gravado = cTMP("12").Total - cTMP("12").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only overwrites Total when 13 is captured with a nonzero Cap1, so a captured zero keeps the
    ''' prior Total. The whole Total is Gravado, and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'ESTABLECE EL VALOR DEL CONCEPTO 13
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS("13").Capturado = True Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                    End If
                End If
                cTMP("13").Exento = 0
                cTMP("13").Gravado = cTMP("13").Total

            End With
        Catch EX As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 12: Cap1 becomes Total when captured, Total is added to PGR1, and
    ''' everything is Gravado.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 13A
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If cTMP("13A").Capturado = True Then
                    cTMP("13A").Total = cTMP("13A").Cap1
                End If
                cTMP("PGR1").Total += cTMP("13A").Total
                cTMP("13A").Exento = 0
                cTMP("13A").Gravado = cTMP("13A").Total - cTMP("13A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & EX.Message)
        End Try
    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 14
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' The test is on Cap1 being nonzero rather than on Capturado, so a zero Cap1
                ' leaves whatever Total the concept already held. That Total is still added to
                ' PGR1.
                If cTMP("14").Cap1 <> 0 Then
                    cTMP("14").Total = cTMP("14").Cap1
                End If
                cTMP("PGR1").Total += cTMP("14").Total
                cTMP("14").Exento = 0
                cTMP("14").Gravado = cTMP("14").Total - cTMP("14").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is paid at twice the daily wage, and Cap2 is then added as a plain amount. Example:
    ''' Cap1 = 1, SueldoDiario = 500, Cap2 = 100 gives 1000 + 100 = 1100, all Gravado and all added
    ''' to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 15
        Try
            With Me
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' A captured concept with Cap1 = 0 is forced to zero before Cap2 is added. A
                ' non-captured concept still applies the Cap1 formula, which also yields zero when
                ' Cap1 is zero.
                If cTMP("15").Capturado = True Then
                    If cTMP("15").Cap1 <> 0 Then
                        cTMP("15").Total = cTMP("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        cTMP("15").Total = 0
                    End If
                Else
                    cTMP("15").Total = cTMP("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                cTMP("15").Total += cTMP("15").Cap2
                cTMP("PGR1").Total += cTMP("15").Total
                cTMP("15").Exento = 0
                cTMP("15").Gravado = cTMP("15").Total - cTMP("15").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & EX.Message)
        End Try
    End Function

    'Funcion para el calculo de la devolucion FONACOT
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If cTMP("16").Capturado = True Then
                    If cTMP("16").Cap1 <> 0 Then
                        cTMP("16").Total = cTMP("16").Cap1 * mTRA.SueldoDiario
                    Else
                        cTMP("16").Total = cTMP("16").Cap2
                    End If
                End If
                cTMP("16").Exento = cTMP("16").Total
                cTMP("16").Gravado = 0
            End With
        Catch EX As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & EX.Message)
        End Try
    End Function

    'gratificacion
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 16A

        Dim SueldoD As Double
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '*********************************************************
                If cTMP("16A").Capturado = True Then
                    cTMP("16A").Total = cTMP("16A").Cap1 * (mTRA.SueldoDiario / 8) * 2
                End If
                ' Adds to the existing Total, so when 16A is not captured Cap2 stacks onto
                ' whatever Total the concept already held.
                cTMP("16A").Total += cTMP("16A").Cap2
                cTMP("PGR1").Total += cTMP("16A").Total
                cTMP("16A").Exento = 0
                cTMP("16A").Gravado = cTMP("16A").Total - cTMP("16A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a direct amount when captured and Cap2 is always added. The result goes to PGR1 and
    ''' is entirely Gravado.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Anteriormente COMPENSACION TEMPORAL

        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If cTMP("16B").Capturado = True Then
                    cTMP("16B").Total = cTMP("16B").Cap1
                End If
                cTMP("16B").Total += cTMP("16B").Cap2
                cTMP("PGR1").Total += cTMP("16B").Total
                cTMP("16B").Exento = 0
                cTMP("16B").Gravado = cTMP("16B").Total - cTMP("16B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same amount pattern as 16B: Cap1 replaces Total when captured, Cap2 is added, the sum goes
    ''' to PGR1, and it is all Gravado.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 17B

        Dim SueldoD As Double
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If cTMP("17B").Capturado = True Then
                    cTMP("17B").Total = cTMP("17B").Cap1
                End If
                cTMP("17B").Total += cTMP("17B").Cap2

                cTMP("PGR1").Total += cTMP("17B").Total
                cTMP("17B").Exento = 0
                cTMP("17B").Gravado = cTMP("17B").Total - cTMP("17B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputes Total, whether captured or not, as Cap1 days at double the daily wage plus
    ''' Cap2 as an amount. The Exento half is capped by a multiple of the minimum wage that depends
    ''' on Cap1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 17

        Dim SueldoD As Double
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO

                Dim mSALMIN As Double
                mSALMIN = GetSalarioMinimo_(mTRA, mPER)
                cTMP("17").Total = (cTMP("17").Cap1 * mTRA.SueldoDiario * 2) + cTMP("17").Cap2
                cTMP("PGR1").Total += cTMP("17").Total
                cTMP("17").Exento = 0

                ' Below 2 in Cap1 (including fractions like 1.5) the cap is five minimum wages;
                ' from 2 up it is ten. Example: Cap1 = 1, SueldoDiario = 500, minimum 200 gives
                ' Total 1000, half 500 is under 1000, so Exento 500 and Gravado 500.
                If cTMP("17").Cap1 < 2 Then
                    If (cTMP("17").Total / 2) > (mSALMIN * 5) Then
                        cTMP("17").Exento = (mSALMIN * 5)
                    Else
                        cTMP("17").Exento = cTMP("17").Total / 2
                    End If
                Else
                    If (cTMP("17").Total / 2) > (mSALMIN * 10) Then
                        cTMP("17").Exento = (mSALMIN * 10)
                    Else
                        cTMP("17").Exento = cTMP("17").Total / 2
                    End If
                End If
                ' Assigned rather than accumulated, so EX17 reflects only the latest run of this
                ' method. p_10C reads the Exento stored on 17 itself.
                cTMP("EX17").Total = cTMP("17").Exento
                cTMP("17").Gravado = cTMP("17").Total - cTMP("17").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the concept 17 calculation: double daily wage per Cap1 day plus Cap2, half exempt up
    ''' to five or ten minimum wages depending on Cap1. The exempt part is written to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO 18

        Dim SueldoD As Double
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO

                Dim mSALMIN As Double
                mSALMIN = GetSalarioMinimo_(mTRA, mPER)
                cTMP("18").Total = (cTMP("18").Cap1 * mTRA.SueldoDiario * 2) + cTMP("18").Cap2
                cTMP("PGR1").Total += cTMP("18").Total
                cTMP("18").Exento = 0
                If cTMP("18").Cap1 < 2 Then
                    If (cTMP("18").Total / 2) > (mSALMIN * 5) Then
                        cTMP("18").Exento = (mSALMIN * 5)
                    Else
                        cTMP("18").Exento = cTMP("18").Total / 2
                    End If
                Else
                    If (cTMP("18").Total / 2) > (mSALMIN * 10) Then
                        cTMP("18").Exento = (mSALMIN * 10)
                    Else
                        cTMP("18").Exento = cTMP("18").Total / 2
                    End If
                End If
                cTMP("EX18").Total = cTMP("18").Exento
                cTMP("18").Gravado = cTMP("18").Total - cTMP("18").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & EX.Message)
        End Try
    End Function

    'prima dominical
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL CONCEPTO
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Nothing is computed unless DVIG and DAUS differ. Inside, the branches take Cap3
                ' first, then Cap2, then Cap1. In each branch the exempt part is capped at one
                ' minimum wage per counted day, and only the excess over that cap is added to
                ' PGR1.
                Dim mSALMIN As Double
                Dim Dif As Double
                Dif = cTMP("DVIG").Total - cTMP("DAUS").Total
                If Dif <> 0 Then

                    ' A concept that is only flagged Capturado with all three Cap values zero
                    ' passes this test but matches no branch below, so its Total stays as it was.
                    If cTMP("19").Cap1 <> 0 Or cTMP("19").Cap2 <> 0 Or cTMP("19").Cap3 <> 0 Or cTMP("19").Capturado = True Then

                        If cTMP("19").Cap3 <> 0 Then
                            ' Cap3 serves as the rate applied to Cap2 days at the daily wage.
                            ' Example: Cap2 = 2, SueldoDiario = 400, Cap3 = 0.25 gives 200; with a
                            ' minimum of 250 the cap is 500, so all 200 is Exento and EX19 becomes
                            ' 200.
                            cTMP("19").Total = (cTMP("19").Cap2 * mTRA.SueldoDiario) * cTMP("19").Cap3
                            mSALMIN = GetSalarioMinimo_(mTRA, mPER)
                            If cTMP("19").Total > mSALMIN * cTMP("19").Cap2 Then
                                cTMP("EX19").Total = mSALMIN * cTMP("19").Cap2
                                cTMP("PGR1").Total += cTMP("19").Total - (mSALMIN * cTMP("19").Cap2)
                                cTMP("19").Exento = mSALMIN * cTMP("19").Cap2
                                cTMP("19").Gravado = cTMP("19").Total - cTMP("19").Exento
                            Else
                                cTMP("EX19").Total = cTMP("19").Total
                                cTMP("19").Exento = cTMP("19").Total
                                cTMP("19").Gravado = cTMP("19").Total - cTMP("19").Exento
                            End If
                        ElseIf cTMP("19").Cap2 <> 0 Then
                            ' Without Cap3, the rate comes from the global
                            ' gPARAMS02.PrimaDominical.
                            cTMP("19").Total = (cTMP("19").Cap2 * mTRA.SueldoDiario) * gPARAMS02.PrimaDominical
                            mSALMIN = GetSalarioMinimo_(mTRA, mPER)
                            If cTMP("19").Total > mSALMIN * cTMP("19").Cap2 Then
                                cTMP("EX19").Total = mSALMIN * cTMP("19").Cap2
                                cTMP("PGR1").Total += cTMP("19").Total - mSALMIN * cTMP("19").Cap2
                                cTMP("19").Exento = mSALMIN * cTMP("19").Cap2
                                cTMP("19").Gravado = cTMP("19").Total - cTMP("19").Exento
                            Else
                                cTMP("EX19").Total = cTMP("19").Total
                                cTMP("19").Exento = cTMP("19").Total
                                cTMP("19").Gravado = cTMP("19").Total - cTMP("19").Exento
                            End If
                        ElseIf cTMP("19").Cap1 <> 0 Then
                            'PERSONAL QUE NO SE LE PAGA PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRA.TipoTrabajador.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRA.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRA.ClavePuesto.Trim & ",") Then Exit Function
                            ' A worker whose Descanso1 or Descanso2 is DOMINGO gets no Cap1-based
                            ' amount; this check applies only to the Cap1 branch.
                            If mTRA.Descanso1.Trim = "DOMINGO" Or mTRA.Descanso2.Trim = "DOMINGO" Then

                                Exit Function
                            End If
                            cTMP("19").Total = (cTMP("19").Cap1 * mTRA.SueldoDiario) * gPARAMS02.PrimaDominical
                            mSALMIN = GetSalarioMinimo_(mTRA, mPER)
                            If cTMP("19").Total > mSALMIN * cTMP("19").Cap1 Then
                                cTMP("EX19").Total = mSALMIN * cTMP("19").Cap1
                                cTMP("PGR1").Total += cTMP("19").Total - (mSALMIN * cTMP("19").Cap1)
                                cTMP("19").Exento = mSALMIN * cTMP("19").Cap1
                                cTMP("19").Gravado = cTMP("19").Total - cTMP("19").Exento
                            Else
                                cTMP("EX19").Total = cTMP("19").Total
                                cTMP("19").Exento = cTMP("19").Total
                                cTMP("19").Gravado = cTMP("19").Total - cTMP("19").Exento
                            End If
                        End If
                    End If
                End If

                ' Runs on every path that reaches here, including when Dif is zero or no branch
                ' fired, adding whatever EX19 currently holds.
                cTMP("EXEN").Total += cTMP("EX19").Total
            End With
        Catch EX As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & EX.Message)
        End Try
    End Function

    'vacaciones pagadas
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'ESTABLECE EL VALOR DEL CONCEPTO 20

        Dim SueldoD As Double
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If cTMP("20").Capturado = True Then
                    If cTMP("20").Cap1 <> 0 Then
                        cTMP("20").Total = cTMP("20").Cap1 * mTRA.SueldoDiario
                        'VELNOTRO SE REQUIERE SIEMPRE CAP1 DE VACACIONES
                        cTMP("DVAC").Cap1 = cTMP("20").Cap1
                    Else
                        cTMP("20").Total = cTMP("20").Cap2
                    End If
                Else
                    ' Without capture and with no positive DVAC.Total, Total keeps its prior
                    ' value. When DVAC.Total is positive, Cap1 is back-filled with the day count
                    ' used.
                    If cTMP("DVAC").Total > 0 Then
                        cTMP("20").Total = (mTRA.SueldoDiario * cTMP("DVAC").Total)
                        cTMP("20").Cap1 = cTMP("DVAC").Total
                    End If
                End If

                cTMP("PGR1").Total += cTMP("20").Total
                cTMP("20").Exento = 0
                cTMP("20").Gravado = cTMP("20").Total - cTMP("20").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("p_20_VACACIONES_: " & EX.Message)
        End Try
    End Function

    'Se calcula las vacaciones en proporcion de los dias trabajados del mes
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With Me
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim DiasDelMes As Integer
                Dim Int1Mes As Integer
                DiasDelMes = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                Int1Mes = 0
                'mes de 31 y es quincenal, y pertence a un trabajador de confianza a la segunda quincena
                If DiasDelMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    'calculamos un dia mas
                    Int1Mes = 1
                End If

                Dim antiguedad As Integer
                ' The year count is the completed years of service plus one. A worker hired on
                ' the last day of one year, in a period ending early the next year, gets 0 + 1 = 1.
                antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim drTemp() As DataRow
                ' Single quotes in the worker type are doubled so the filter expression stays well
                ' formed. Seniority is compared as a quoted value.
                drTemp = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                Dim diasVacaciones As Integer = 0
                Dim porcentajePrima As Double = 0
                Dim diasVacacionesMes As Double = 0

                ' With no matching row, every value stays zero, so 20A ends with Total 0 and 21
                ' receives Cap1 = 0.
                If drTemp.Length > 0 Then
                    diasVacaciones = drTemp(0)("dias_vacaciones")
                    porcentajePrima = drTemp(0)("porcentaje_prima")
                    ' Uses floating division, so 12 days gives about 0.03288 per day.
                    diasVacacionesMes = diasVacaciones / 365
                End If

                ' Marking 21 as captured with this Cap1 sends a later p_21_PRIMA_VACACIONAL_ into
                ' its captured branch, so 20A must run before 21 for the proportional prima to use
                ' it.
                cTMP("21").Cap1 = diasVacacionesMes
                cTMP("21").Capturado = True

                cTMP("20A").Cap1 = diasVacacionesMes
                ' Example: 0.03288 * (DNOM 15 + DPEND 0 + 0) * SueldoDiario 500 is about 246.58,
                ' all Gravado.
                cTMP("20A").Total = diasVacacionesMes * (cTMP("DNOM").Total + cTMP("DPEND").Total + Int1Mes) * mTRA.SueldoDiario
                cTMP("20A").Exento = 0
                cTMP("20A").Gravado = cTMP("20A").Total
            End With
        Catch EX As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & EX.Message)
        End Try
    End Function

    'prima vacacional
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'ESTABLECE EL VALOR DEL concepto
        Try
            With Me
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim cTMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cTMP2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim SALMIN As Double

                SALMIN = GetSalarioMinimo_(mTRA, mPER) * 15

                If cTMP("21").Capturado = True Then

                    If cTMP("21").Cap1 <> 0 Then
                        ' Cap1 days at the daily wage times the worker's f_pvaca percentage.
                        ' Example: Cap1 = 0.49315 from 20A, SueldoDiario = 500, f_pvaca = 25 gives
                        ' about 61.64, well under a cap of 3000 with a minimum of 200, so it is
                        ' all Exento.
                        cTMP("21").Total = cTMP("21").Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                    ElseIf cTMP("21").Cap2 <> 0 Then
                        cTMP("21").Total = cTMP("21").Cap2
                    Else
                        cTMP("21").Total = 0
                    End If

                    ' With a zero Total, Exento, Gravado and EX21 are left unchanged. Nothing in
                    ' this method adds to PGR1 or EXEN.
                    If cTMP("21").Total <> 0 Then
                        If SALMIN > cTMP("21").Total Then
                            cTMP("EX21").Total = cTMP("21").Total
                            cTMP("21").Exento = cTMP("21").Total
                            cTMP("21").Gravado = cTMP("21").Total - cTMP("21").Exento
                        Else
                            cTMP("EX21").Total = SALMIN
                            cTMP("21").Exento = SALMIN
                            cTMP("21").Gravado = cTMP("21").Total - cTMP("21").Exento
                        End If
                    End If
                Else
                    ' Only "P", "A" and "C" dispatch to a helper; any other value leaves 21
                    ' untouched. Each helper receives both the period and the annual collections.
                    If (gPARAMS02.TipoPrimaVacacional = "P") Then
                        'Proporcional (Se calcula a cada periodo)
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, cTMP, cTMP2)
                    ElseIf (gPARAMS02.TipoPrimaVacacional = "A") Then
                        'Al Aniversario del trabajador
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, cTMP, cTMP2)
                    ElseIf (gPARAMS02.TipoPrimaVacacional = "C") Then
                        'Capturada
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, cTMP, cTMP2)
                    End If
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & EX.Message)
        End Try
    End Function
#End Region

End Class
