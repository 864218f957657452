' Computes pay for a set of concepts keyed by code (17, 17A, 17B, 18, 19, 20, 20A, 20B, 20C, 21)
' and splits each one into exempt and taxable parts. VB is case-insensitive, so mConceptos is the
' mCONCEPTOS parameter, and every result is written straight into that collection. Each routine
' sets its concept's Total, Exento and Gravado and adds into shared accumulator concepts such as
' PGR1, EXEN and EX17, so the collection carries state from call to call. Some routines read
' values that others leave behind: 20C and the proportional premium read concept 20's Cap1, and 20
' and 20A both read and write the day counter DVAC, so the order of calls changes the results.
' Exemption limits are multiples of gPARAMS02.UMA_Diario, and each routine catches its own errors,
' shows them in a message box and keeps whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.NOM_CONSTANTES
Imports LORVAVEX.ESPIRIT.CALCULO.OBJETOS


Partial Public Class CLS_VALRERO : Implements I_FORMULARIO



#Region "CONCEPTOS"
    ''' <summary>
    ''' Total is Cap1 days at double daily pay plus Cap2 as a flat amount, and the whole Total, not
    ''' just the taxable part, is added to PGR1. Half of Total is exempt, up to 5 UMA days when Cap1
    ''' is under 2 and up to 10 otherwise. Example: UMA 100, SueldoDiario 800, Cap1 1, Cap2 0 gives
    ''' Total 1600. Half of that is 800, which is over 500, so Exento is 500 and Gravado is 1100.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            'Dim mConceptos = mCONCEPTOS
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mUMA_Diario As Double = gPARAMS02.UMA_Diario


            ' Total is rebuilt on every call, whether or not the concept was captured, so anything
            ' already in Total is replaced.
            mConceptos.Item("17").Total = (mConceptos.Item("17").Cap1 * empleado.SueldoDiario * 2) + mConceptos.Item("17").Cap2 'tomar  2*
            mConceptos.Item("PGR1").Total += mConceptos.Item("17").Total

            '17.- EXENTOS DE ESTE CONCEPTO.
            mConceptos.Item("17").Exento = 0.0
            ' A Cap1 below 2, fractions such as 1.5 included, selects the 5-UMA ceiling, and 2 or
            ' more selects the 10-UMA ceiling.
            If mConceptos.Item("17").Cap1 < 2 Then   'veces
                If (mConceptos.Item("17").Total / 2 > mUMA_Diario * 5) Then
                    mConceptos.Item("17").Exento = (mUMA_Diario * 5)
                Else
                    mConceptos.Item("17").Exento = (mConceptos.Item("17").Total / 2)
                End If
            Else
                If (mConceptos.Item("17").Total / 2 > mUMA_Diario * 10) Then
                    mConceptos.Item("17").Exento = (mUMA_Diario * 10)
                Else
                    mConceptos.Item("17").Exento = (mConceptos.Item("17").Total / 2)
                End If

            End If
            ' EX17 is added to, not assigned, because 17A and 17B add their exempt parts into the
            ' same accumulator, so calling this twice on one collection counts it twice.
            mConceptos.Item("EX17").Total += mConceptos.Item("17").Exento
            mConceptos.Item("17").Gravado = mConceptos.Item("17").Total - mConceptos.Item("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is rebuilt as Cap1 days times daily pay only when the concept was captured, and DFXV
    ''' receives the day count. Otherwise the Total already in the collection is used as it is.
    ''' Daily pay at or below one UMA makes the whole amount exempt, and higher pay uses the same
    ''' half-of-total rule as 17. Unlike 17, nothing here is added to PGR1.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            'Dim mConceptos = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mUMA_Diario As Double = gPARAMS02.UMA_Diario

            If mConceptos.Item("17A").Capturado Then
                mConceptos.Item("17A").Total = mConceptos.Item("17A").Cap1 * empleado.SueldoDiario
                mConceptos.Item("DFXV").Total = mConceptos.Item("17A").Cap1
            End If
            ' Both parts are cleared first, so a zero Total leaves Exento and Gravado at 0 and
            ' adds nothing to EX17.
            mConceptos.Item("17A").Exento = 0.0
            mConceptos.Item("17A").Gravado = 0.0

            If mConceptos.Item("17A").Total <> 0.0 Then

                ' Example: with UMA 100, a SueldoDiario of 100 or less makes all of Total exempt
                ' no matter how many days Cap1 holds.
                If empleado.SueldoDiario <= mUMA_Diario Then
                    mConceptos.Item("17A").Exento = mConceptos.Item("17A").Total
                    mConceptos.Item("17A").Gravado = 0.0
                Else


                    ' The day count in Cap1 picks the ceiling just as in 17. Example: Cap1 3, UMA
                    ' 100 and Total 3000 give half 1500, which is over 1000, so Exento is 1000 and
                    ' Gravado is 2000.
                    If mConceptos.Item("17A").Cap1 < 2 Then

                        If (mConceptos.Item("17A").Total / 2 > mUMA_Diario * 5) Then
                            mConceptos.Item("17A").Exento = (mUMA_Diario * 5)
                        Else
                            mConceptos.Item("17A").Exento = (mConceptos.Item("17A").Total / 2)
                        End If
                    Else
                        If (mConceptos.Item("17A").Total / 2 > mUMA_Diario * 10) Then
                            mConceptos.Item("17A").Exento = (mUMA_Diario * 10)
                        Else
                            mConceptos.Item("17A").Exento = (mConceptos.Item("17A").Total / 2)
                        End If

                    End If
                    mConceptos.Item("17A").Gravado = mConceptos.Item("17A").Total - mConceptos.Item("17A").Exento
                End If
                mConceptos.Item("EX17").Total += mConceptos.Item("17A").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 holds an amount here, not a day count: when captured it becomes Total directly. After
    ''' that, the low-wage rule and the half-of-total rule of 17A apply. Nothing is added to PGR1,
    ''' and the exempt part goes into EX17 alongside 17 and 17A.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            'Dim mConceptos = mCONCEPTOS
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mUMA_Diario As Double = gPARAMS02.UMA_Diario

            If mConceptos.Item("17B").Capturado Then
                mConceptos.Item("17B").Total = mConceptos.Item("17B").Cap1
            End If

            mConceptos.Item("17B").Exento = 0
            mConceptos.Item("17B").Gravado = 0
            If mConceptos.Item("17B").Total <> 0 Then

                If empleado.SueldoDiario <= mUMA_Diario Then
                    mConceptos.Item("17B").Exento = mConceptos.Item("17B").Total
                    mConceptos.Item("17B").Gravado = 0.0
                Else


                    ' Because Cap1 is the amount itself, the 5-UMA ceiling is chosen only for
                    ' amounts under 2, and any larger amount gets the 10-UMA ceiling.
                    If mConceptos.Item("17B").Cap1 < 2 Then

                        If (mConceptos.Item("17B").Total / 2 > mUMA_Diario * 5) Then
                            mConceptos.Item("17B").Exento = (mUMA_Diario * 5)
                        Else
                            mConceptos.Item("17B").Exento = (mConceptos.Item("17B").Total / 2)
                        End If
                    Else
                        If (mConceptos.Item("17B").Total / 2 > mUMA_Diario * 10) Then
                            mConceptos.Item("17B").Exento = (mUMA_Diario * 10)
                        Else
                            mConceptos.Item("17B").Exento = (mConceptos.Item("17B").Total / 2)
                        End If

                    End If
                    mConceptos.Item("17B").Gravado = mConceptos.Item("17B").Total - mConceptos.Item("17B").Exento

                End If
                mConceptos.Item("EX17").Total += mConceptos.Item("17B").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total uses the same double-pay formula as 17, and the full exemption for daily pay at or
    ''' below one UMA comes from 17A. Total is not added to PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            'Dim mConceptos = mCONCEPTOS
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mUMA_Diario As Double = gPARAMS02.UMA_Diario


            ' Cap1 is taken as days paid at double daily pay, and Cap2 is added as a flat amount.
            ' The formula runs whether or not the concept was captured.
            mConceptos.Item("18").Total = (mConceptos.Item("18").Cap1 * empleado.SueldoDiario * 2) + mConceptos.Item("18").Cap2

            '18.- EXENTOS DE ESTE CONCEPTO.
            mConceptos.Item("18").Exento = 0.0
            If empleado.SueldoDiario <= mUMA_Diario Then
                mConceptos.Item("18").Exento = mConceptos.Item("18").Total
                mConceptos.Item("18").Gravado = 0
            Else


                If mConceptos.Item("18").Cap1 < 2 Then

                    If (mConceptos.Item("18").Total / 2 > mUMA_Diario * 5) Then
                        mConceptos.Item("18").Exento = (mUMA_Diario * 5)
                    Else
                        mConceptos.Item("18").Exento = (mConceptos.Item("18").Total / 2)
                    End If
                Else
                    If (mConceptos.Item("18").Total / 2 > mUMA_Diario * 10) Then
                        mConceptos.Item("18").Exento = (mUMA_Diario * 10)
                    Else
                        mConceptos.Item("18").Exento = (mConceptos.Item("18").Total / 2)
                    End If

                End If
                mConceptos.Item("18").Gravado = mConceptos.Item("18").Total - mConceptos.Item("18").Exento
            End If

            ' EX18 is assigned rather than added to, so it always equals this concept's latest
            ' Exento.
            mConceptos.Item("EX18").Total = mConceptos.Item("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is the day count times daily pay times gPARAMS02.PrimaDominical, applied as it stands
    ''' with no division by 100. Up to one UMA per day is exempt, and the excess is both added to
    ''' PGR1 and recorded as Gravado.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            'Dim mConceptos = mCONCEPTOS
            Dim mUMA_Diario As Double

            ' Nothing is computed unless the concept was captured. Even so, the final step adds
            ' EX19 to EXEN with whatever value EX19 already holds.
            If mConceptos.Item("19").Capturado Then

                ' The exclusion checks and the DOMINGO rest-day check only zero Cap1. A nonzero
                ' Cap2 is used in preference to Cap1, so these checks matter only when Cap2 is 0.
                If mConceptos.Item("19").Cap1 <> 0 Then
                    ' A key matches only a whole entry of the comma-separated exclusion list,
                    ' the first and last included, and a blank key matches nothing. Any match
                    ' zeroes the Sunday count in Cap1.
                    If empleado.TipoTrabajador.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & empleado.TipoTrabajador.Trim & ",") <> 0 Then
                        mConceptos.Item("19").Cap1 = 0.0
                    End If
                    If empleado.ClaveDepartamento.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & empleado.ClaveDepartamento.Trim & ",") <> 0 Then
                        mConceptos.Item("19").Cap1 = 0.0
                    End If
                    If empleado.ClavePuesto.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & empleado.ClavePuesto.Trim & ",") <> 0 Then
                        mConceptos.Item("19").Cap1 = 0.0
                    End If

                    ' A worker with DOMINGO as either rest day (Descanso1 or Descanso2) also has
                    ' the day count in Cap1 zeroed.
                    If empleado.Descanso1.Trim = "DOMINGO" Or empleado.Descanso2.Trim = "DOMINGO" Then
                        mConceptos.Item("19").Cap1 = 0.0
                    End If
                End If

                ' When Cap2 is nonzero it is the day count used, and it overrides Cap1, including
                ' a Cap1 that was just zeroed above.
                If mConceptos.Item("19").Cap2 <> 0 Then
                    mConceptos.Item("19").Total = mConceptos.Item("19").Cap2 * empleado.SueldoDiario * gPARAMS02.PrimaDominical
                    mUMA_Diario = gPARAMS02.UMA_Diario

                    ' Example: UMA 100, SueldoDiario 600, factor 0.25 and Cap2 2 give Total 300
                    ' against a ceiling of 200. EX19 becomes 200, PGR1 grows by 100 and Gravado is
                    ' 100. A Total exactly equal to the ceiling falls to the else branch and is
                    ' fully exempt.
                    If mConceptos.Item("19").Total > mUMA_Diario * mConceptos.Item("19").Cap2 Then
                        mConceptos.Item("EX19").Total = mUMA_Diario * mConceptos.Item("19").Cap2
                        mConceptos.Item("PGR1").Total += (mConceptos.Item("19").Total - mUMA_Diario * mConceptos.Item("19").Cap2)
                        mConceptos.Item("19").Exento = mUMA_Diario * mConceptos.Item("19").Cap2
                        mConceptos.Item("19").Gravado = mConceptos.Item("19").Total - mConceptos.Item("19").Exento
                    Else
                        mConceptos.Item("EX19").Total = mConceptos.Item("19").Total
                        mConceptos.Item("19").Exento = mConceptos.Item("19").Total
                        mConceptos.Item("19").Gravado = mConceptos.Item("19").Total - mConceptos.Item("19").Exento
                    End If
                Else
                    ' This branch is the same ceiling logic as above, but driven by Cap1 after the
                    ' exclusion checks have run.
                    If mConceptos.Item("19").Cap1 <> 0 Then
                        mConceptos.Item("19").Total = mConceptos.Item("19").Cap1 * empleado.SueldoDiario * gPARAMS02.PrimaDominical
                        mUMA_Diario = gPARAMS02.UMA_Diario

                        If mConceptos.Item("19").Total > mUMA_Diario * mConceptos.Item("19").Cap1 Then
                            mConceptos.Item("EX19").Total = mUMA_Diario * mConceptos.Item("19").Cap1
                            mConceptos.Item("PGR1").Total += (mConceptos.Item("19").Total - mUMA_Diario * mConceptos.Item("19").Cap1)
                            mConceptos.Item("19").Exento = mUMA_Diario * mConceptos.Item("19").Cap1
                            mConceptos.Item("19").Gravado = mConceptos.Item("19").Total - mConceptos.Item("19").Exento
                        Else
                            mConceptos.Item("EX19").Total = mConceptos.Item("19").Total
                            mConceptos.Item("19").Exento = mConceptos.Item("19").Total
                            mConceptos.Item("19").Gravado = mConceptos.Item("19").Total - mConceptos.Item("19").Exento
                        End If
                    End If
                End If

            End If

            ' EXEN is accumulated with +=, so each call adds EX19 again.
            mConceptos.Item("EXEN").Total += mConceptos.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation-day pay is fully taxable, and its whole Total is added to PGR1. When captured, Cap1
    ''' days are paid at daily pay and copied into DVAC's Cap1 and Total, while a zero Cap1 clears
    ''' both 20 and DVAC. When not captured, the day count is read from DVAC.Total instead.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            'Dim mConceptos = mCONCEPTOS
            Dim mdias As Double = 0.0
            Dim mANIVERSARIO As Double = 0.0
            Dim mp As CLS_PERIODO = mPERIODO


            ' In the captured case DVAC is set, not added to, so any days DVAC held before are
            ' replaced by this concept's Cap1.
            If mConceptos.Item("20").Capturado Then
                If mConceptos.Item("20").Cap1 = 0 Then
                    mConceptos.Item("20").Total = 0.0
                    mConceptos.Item("DVAC").Cap1 = 0.0
                    mConceptos.Item("DVAC").Total = 0.0

                Else
                    If mConceptos.Item("20").Cap1 <> 0 Then
                        mConceptos.Item("20").Total = mConceptos.Item("20").Cap1 * empleado.SueldoDiario
                        mConceptos.Item("DVAC").Cap1 = mConceptos.Item("20").Cap1
                        mConceptos.Item("DVAC").Total = mConceptos.Item("20").Cap1
                    Else
                        If mConceptos.Item("20").Cap2 <> 0 Then
                            mConceptos.Item("20").Total = mConceptos.Item("20").Cap2
                        End If
                    End If
                End If
            Else
                ' Only a positive DVAC.Total produces pay, and a zero or negative value clears
                ' Total, Cap1 and Cap2. Both category branches end with Cap2 at 0, since
                ' mANIVERSARIO stays 0.
                If mConceptos.Item("DVAC").Total > 0 Then
                    mdias = mConceptos.Item("DVAC").Total
                    If Mid(mp.Categoria, 1, 1) = "S" Then
                        mConceptos.Item("20").Total = empleado.SueldoDiario * mdias
                        mConceptos.Item("20").Cap1 = mdias
                        mConceptos.Item("20").Cap2 = mANIVERSARIO
                    Else
                        mANIVERSARIO = 0.0
                        mConceptos.Item("20").Total = empleado.SueldoDiario * mdias
                        mConceptos.Item("20").Cap1 = mdias
                        mConceptos.Item("20").Cap2 = mANIVERSARIO
                    End If
                Else
                    mConceptos.Item("20").Total = 0.0
                    mConceptos.Item("20").Cap1 = 0.0
                    mConceptos.Item("20").Cap2 = 0.0
                End If
            End If

            ' Exento is fixed at 0, so Gravado always equals Total.
            mConceptos.Item("PGR1").Total += mConceptos.Item("20").Total
            mConceptos.Item("20").Exento = 0.0
            mConceptos.Item("20").Gravado = mConceptos.Item("20").Total - mConceptos.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is paid at daily pay and added onto DVAC.Total, while 20 sets
    ''' DVAC.Total. A zero Cap1 resets DVAC. When not captured, DVAC.Total days are paid, and the
    ''' result is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'Dim mConceptos = mCONCEPTOS

            If mConceptos.Item("20A").Capturado Then
                If mConceptos.Item("20A").Cap1 = 0 Then
                    mConceptos.Item("20A").Total = 0.0
                    mConceptos.Item("DVAC").Cap1 = 0.0
                    mConceptos.Item("DVAC").Total = 0.0
                Else
                    If mConceptos.Item("20A").Cap1 <> 0 Then
                        mConceptos.Item("20A").Total = mConceptos.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        mConceptos.Item("DVAC").Total += mConceptos.Item("20A").Cap1
                    Else
                        mConceptos.Item("20A").Total = 0.0
                        mConceptos.Item("DVAC").Total += mConceptos.Item("20A").Cap1
                    End If
                End If
            Else
                ' The current DVAC.Total is used as it stands, so days already placed there by
                ' concept 20 in the same run are paid again under 20A.
                mConceptos.Item("20A").Total = mTRABAJADOR.SueldoDiario * mConceptos.Item("DVAC").Total
                mConceptos.Item("20A").Cap1 = mConceptos.Item("DVAC").Total
            End If
            mConceptos.Item("PGR1").Total += mConceptos.Item("20A").Total
            mConceptos.Item("20A").Exento = 0.0
            mConceptos.Item("20A").Gravado = mConceptos.Item("20A").Total - mConceptos.Item("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is reset to 0 on every call and filled only from a captured Cap1 amount, so an
    ''' uncaptured 20B always ends with Total, Exento and Gravado at 0.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            'Dim mConceptos = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR


            '20B Gratif x vACACIONES
            mConceptos.Item("20B").Total = 0.0

            If mConceptos.Item("20B").Capturado Then
                mConceptos.Item("20B").Total = mConceptos.Item("20B").Cap1
            End If

            mConceptos.Item("PGR1").Total += mConceptos.Item("20B").Total
            mConceptos.Item("20B").Exento = 0.0
            mConceptos.Item("20B").Gravado = mConceptos.Item("20B").Total - mConceptos.Item("20B").Exento

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs only for period categories that start with S, and other periods leave 20C untouched and
    ''' add nothing to PGR1. When not captured, the day count is read from 20.Cap1 as it stands, so
    ''' the result depends on p_20_VACACIONES_ having set that value first.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            'Dim mConceptos = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mDIAS As Double
            '20C SEPTIMO DIA
            If Mid(mp.Categoria, 1, 1) = "S" Then
                If mConceptos.Item("20C").Capturado Then
                    mConceptos.Item("20C").Total = mConceptos.Item("20C").Cap1
                Else
                    mDIAS = mConceptos.Item("20").Cap1
                    mConceptos.Item("20C").Cap1 = mDIAS
                    mConceptos.Item("20C").Total = mDIAS * empleado.SueldoDiario
                    ' SEPD is added to, so each call adds the same days again.
                    mConceptos.Item("SEPD").Total += mDIAS
                End If
                mConceptos.Item("PGR1").Total += mConceptos.Item("20C").Total
                mConceptos.Item("20C").Exento = 0.0
                mConceptos.Item("20C").Gravado = mConceptos.Item("20C").Total - mConceptos.Item("20C").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, the premium comes from the first nonzero of three inputs: Cap1 days at daily
    ''' pay times the worker's f_pvaca percent, then Cap2 percent of 20's Total, then Cap3 as a
    ''' fixed amount. The exempt part is capped at 15 UMA per year, less what the annual EX21 has
    ''' already used. When not captured, the work is handed to the routine chosen by
    ''' TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            'Dim mConceptos = mCONCEPTOS
            Dim mANUALES = mCONCEPTOSANUALES
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mUMAX15 As Double
            Dim mcant As Double

            If mConceptos.Item("21").Capturado Then
                ' All three captures at zero clear the premium.
                If mConceptos.Item("21").Cap1 = 0 And mConceptos.Item("21").Cap2 = 0 And mConceptos.Item("21").Cap3 = 0 Then
                    mConceptos.Item("21").Total = 0.0
                Else
                    If mConceptos.Item("21").Cap1 <> 0 Then
                        mConceptos.Item("21").Total = mConceptos.Item("21").Cap1 * empleado.SueldoDiario * (empleado.f_pvaca / 100)
                    Else
                        If mConceptos.Item("21").Cap2 <> 0 Then
                            ' Cap1 is 0 here, so the Cap2 percent is taken of the vacation pay in 20.
                            mConceptos.Item("21").Total = mConceptos.Item("20").Total * (mConceptos.Item("21").Cap2 / 100)
                        Else
                            mConceptos.Item("21").Total = mConceptos.Item("21").Cap3
                        End If
                    End If
                End If
                ' The yearly room is the full 15 UMA in a year-start period, and otherwise 15 UMA
                ' less the annual EX21, floored at 0. The equality test compares the two values as
                ' strings, so values that print the same are treated as exhausted. Example: UMA
                ' 100 gives 1500, and 1200 already used leaves 300. A Total of 500 then gives EX21
                ' 300, adds 200 to PGR1 and leaves Gravado at 200.
                mUMAX15 = gPARAMS02.UMA_Diario * 15
                If Not mANUALES Is Nothing Then
                    With mANUALES.Item("EX21")
                        If mp.IsAnioInicio Then
                            mcant = mUMAX15
                        Else
                            If mUMAX15.ToString = .AcumuladoAnual.ToString Then
                                mcant = 0.0
                            Else
                                mcant = mUMAX15 - .AcumuladoAnual
                            End If
                        End If
                        If mcant < 0.0 Then mcant = 0.0
                        ' A room larger than Total makes the whole Total exempt. A room exactly
                        ' equal to Total takes the next branch, which gives the same split and
                        ' adds 0 to PGR1.
                        If mcant > mConceptos.Item("21").Total Then
                            mConceptos.Item("EX21").Total = mConceptos.Item("21").Total
                            mConceptos.Item("21").Exento = mConceptos.Item("21").Total
                            mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                        Else
                            If mcant > 0 Then
                                mConceptos.Item("EX21").Total = mcant
                                mConceptos.Item("PGR1").Total += (mConceptos.Item("21").Total - mcant)
                                mConceptos.Item("21").Exento = mcant
                                mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                            Else
                                ' With the yearly cap used up, 0.01 is still recorded as exempt
                                ' and the rest of the total, never below 0, is taxable.
                                mConceptos.Item("EX21").Total = 0.01
                                mConceptos.Item("21").Exento = 0.01
                                mConceptos.Item("21").Gravado = Math.Max(mConceptos.Item("21").Total - mConceptos.Item("21").Exento, 0)
                            End If
                        End If
                    End With
                Else
                    ' Without annual data, the 15-UMA ceiling applies to this payment alone.
                    ' Example: with UMA 100, a Total of 2000 gives EX21 1500, and 500 goes to PGR1
                    ' and Gravado. This captured path does not add EX21 into EXEN.
                    If mConceptos.Item("21").Total > mUMAX15 And mConceptos.Item("21").Total > 0 Then
                        mConceptos.Item("EX21").Total = mUMAX15
                        mConceptos.Item("PGR1").Total += (mConceptos.Item("21").Total - mUMAX15)
                        mConceptos.Item("21").Total = mConceptos.Item("21").Total
                        mConceptos.Item("21").Exento = mUMAX15
                        mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                    Else
                        mConceptos.Item("EX21").Total = mConceptos.Item("21").Total
                        mConceptos.Item("21").Exento = mConceptos.Item("21").Total
                        mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                    End If
                End If
            Else
                ' Any TipoPrimaVacacional other than P, A or C leaves concept 21 exactly as it
                ' was.
                If gPARAMS02.TipoPrimaVacacional = "P" Then 'Proporcional
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(empleado, mp, mConceptos, mANUALES)
                Else
                    If gPARAMS02.TipoPrimaVacacional = "A" Then 'Aniversario
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(empleado, mp, mConceptos, mANUALES)
                    Else
                        If gPARAMS02.TipoPrimaVacacional = "C" Then 'Capturada
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(empleado, mp, mConceptos, mANUALES)
                        End If
                    End If
                End If
            End If
            ' DPVA takes Cap1 only when a premium was produced. In the proportional routine Cap1
            ' holds the combined day count, or 0 when the premium was based on amounts.
            If mConceptos.Item("21").Total <> 0.0 Then
                mConceptos.Item("DPVA").Total = mConceptos.Item("21").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The day count is 20.Cap1 plus 20A.Cap1. With days, the premium is days times daily pay times
    ''' f_pvaca/100, and the days and percent are stored in Cap1 and Cap2. Without days, the percent
    ''' is applied to the combined Totals of 20 and 20A, and that base is kept in Cap3. Example: 6
    ''' days, daily pay 500 and f_pvaca 25 give 750.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            'Dim mConceptos = mCONCEPTOS
            Dim mANUALES = mCONCEPTOSANUALES
            Dim mp As CLS_PERIODO = mPERIODO
            Dim mUMAX15 As Double = gPARAMS02.UMA_Diario * 15
            Dim mdias As Double = mConceptos.Item("20").Cap1 + mConceptos.Item("20A").Cap1
            Dim mAcumulado As Double
            If Not mdias = 0 Then
                mConceptos.Item("21").Total = (mdias * empleado.SueldoDiario) * (empleado.f_pvaca / 100)
                mConceptos.Item("21").Cap1 = mdias
                mConceptos.Item("21").Cap2 = empleado.f_pvaca
                mConceptos.Item("21").Cap3 = 0.0
            Else
                mConceptos.Item("21").Total = (mConceptos.Item("20").Total + mConceptos.Item("20A").Total) * (empleado.f_pvaca / 100)
                mConceptos.Item("21").Cap1 = 0.0
                mConceptos.Item("21").Cap2 = empleado.f_pvaca
                mConceptos.Item("21").Cap3 = mConceptos.Item("20").Total + mConceptos.Item("20A").Total

            End If

            ' The yearly room is worked out as in the captured path, but there is no
            ' string-equality test and no 0.01 minimum. When the room is 0, EX21 is 0 and the
            ' whole Total goes to PGR1 and Gravado.
            If Not mANUALES Is Nothing Then
                With mANUALES.Item("EX21")
                    If mp.IsAnioInicio Then
                        mAcumulado = mUMAX15
                    Else
                        mAcumulado = mUMAX15 - .AcumuladoAnual
                    End If
                    If mAcumulado < 0.0 Then mAcumulado = 0.0
                    If mAcumulado > mConceptos.Item("21").Total Then
                        mConceptos.Item("EX21").Total = mConceptos.Item("21").Total
                        mConceptos.Item("21").Exento = mConceptos.Item("21").Total
                        mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                    Else
                        mConceptos.Item("EX21").Total = mAcumulado
                        mConceptos.Item("PGR1").Total += (mConceptos.Item("21").Total - mAcumulado)
                        mConceptos.Item("21").Exento = mAcumulado
                        mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                    End If
                End With
            Else
                If mConceptos.Item("21").Total > mUMAX15 And mConceptos.Item("21").Total > 0 Then
                    mConceptos.Item("EX21").Total = mUMAX15
                    mConceptos.Item("PGR1").Total += (mConceptos.Item("21").Total - mUMAX15)
                    mConceptos.Item("21").Exento = mUMAX15
                    mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                Else
                    mConceptos.Item("EX21").Total = mConceptos.Item("21").Total
                    mConceptos.Item("21").Exento = mConceptos.Item("21").Total
                    mConceptos.Item("21").Gravado = mConceptos.Item("21").Total - mConceptos.Item("21").Exento
                End If
            End If
            ' The proportional path adds EX21 into EXEN, while the captured path in
            ' p_21_PRIMA_VACACIONAL_ does not.
            mConceptos.Item("EXEN").Total += mConceptos.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
