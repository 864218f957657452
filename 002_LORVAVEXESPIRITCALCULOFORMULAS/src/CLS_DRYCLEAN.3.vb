' Computes a block of payroll perception concepts for one worker and period. Each method reads
' captured inputs Cap1, Cap2 and Cap3 from the concept collection and writes back Total, Exento
' and Gravado. Most methods add their amount, or its taxable excess, to the PGR1 running total,
' and several add to shared accumulators such as EX17, EXEN and SEPD, so calling one twice adds
' twice. The vacation methods depend on order: 20B and 20C read 20.Cap1 and 20A.Cap1, which
' p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ fill when nothing was captured. Exempt parts of concepts
' 17, 17A, 17B, 18, 19 and 21 are capped in multiples of the minimum daily wage from
' GetSalarioMinimo_, and any exception is shown in a message box and swallowed, leaving the
' collection partly updated.
Option Strict Off
Option Explicit On


Imports LORVAVEX.ESPIRIT
Imports Calculo.TABLAS


Partial Public Class CLS_DRYCLEAN
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Uses Cap1 as the amount only when the concept was captured; otherwise the Total held before
    ''' the call is kept and is still added to PGR1, and the whole amount is taxable.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("15A").Capturado Then
                    .Item("15A").Total = .Item("15A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15A").Total

                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try

    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    'ASISTENCIAS
                    If .Item("16").Cap1 <> 0 Then
                        ' When Cap1 is zero the Total held before the call is kept, and the Cap2
                        ' bonus below is added on top of it; for Cap1 3, SueldoDiario 200 and Cap2
                        ' 150 the Total is 750.
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    'BONOS
                    .Item("16").Total = .Item("16").Total + .Item("16").Cap2

                    ' Added to PGR1 only after the bonus, so the gross includes both the days and
                    ' the Cap2 amount.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 straight into Total whether or not the concept is flagged as captured, and
    ''' counts it all as taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    .Item("16A").Total = .Item("16A").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same flow as p_16A_EVENTOS_, for concept 16B.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as P_15A_TRANSPORTE for concept 16C: a captured Cap1 replaces Total, which is then
    ''' added to PGR1 and is wholly taxable.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("16C").Capturado Then
                    .Item("16C").Total = .Item("16C").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16C").Total

                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same flow as P_15A_TRANSPORTE, for concept 16D.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("16D").Capturado Then
                    .Item("16D").Total = .Item("16D").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16D").Total

                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays Cap1 days at the daily salary plus the amount in Cap2, then exempts half of it, capped
    ''' at 5 minimum daily wages when Cap1 is below 2 and at 10 when it is 2 or more.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSOLDIARIOMIN As Double

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    ' The minimum wage is looked up for this worker and period and fixes both caps
                    ' below.
                    mSOLDIARIOMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' For Cap1 1, SueldoDiario 300 and Cap2 0 the Total is 300; with a minimum
                    ' wage of 100, half is 150, under the cap of 500, so 150 is exempt.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario + .Item("17").Cap2
                    ' The whole Total, exempt part included, goes into PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total

                    .Item("17").Exento = 0
                    ' A Cap1 of 1.5 still takes the lower cap; for Cap1 3, SueldoDiario 1000 and
                    ' minimum wage 100, half the Total is 1500, so the cap of 1000 applies.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > mSOLDIARIOMIN * 5 Then
                            .Item("17").Exento = mSOLDIARIOMIN * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mSOLDIARIOMIN * 10 Then
                            .Item("17").Exento = mSOLDIARIOMIN * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is accumulated because 17A and 17B add their exempt parts to the same
                    ' total.
                    .Item("EX17").Total = .Item("EX17").Total + .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values captured Cap1 days at the daily salary and records the day count in DFXV; this method
    ''' adds nothing to PGR1, and only its exempt part reaches EX17.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mSOLDIARIOMIN As Double

        Try

            With mCONCEPTOS
                mSOLDIARIOMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' Without capture, Total, DFXV and Cap1 keep whatever they held before the call.
                If .Item("17A").Capturado Then
                    .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DFXV").Total = .Item("17A").Cap1
                End If


                ' Both are cleared first, so a zero Total leaves them at zero and skips the
                ' exemption and EX17.
                .Item("17A").Exento = 0
                .Item("17A").Gravado = 0

                If .Item("17A").Total <> 0 Then
                    ' Same tiers as concept 17: half the Total, capped at 5 or 10 minimum wages
                    ' depending on whether Cap1 is below 2.
                    If .Item("17A").Cap1 < 2 Then
                        If .Item("17A").Total / 2 > mSOLDIARIOMIN * 5 Then
                            .Item("17A").Exento = mSOLDIARIOMIN * 5
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2
                        End If
                    Else
                        If .Item("17A").Total / 2 > mSOLDIARIOMIN * 10 Then
                            .Item("17A").Exento = mSOLDIARIOMIN * 10
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2
                        End If
                    End If
                    .Item("EX17").Total = .Item("EX17").Total + .Item("17A").Exento
                    .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes Cap1 as a ready amount rather than days, and adds it to PGR1 only when the concept was
    ''' captured.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSOLDIARIOMIN As Double

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    mSOLDIARIOMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                    End If

                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = 0

                    If .Item("17B").Total <> 0 Then
                        ' Cap1 here is the amount itself, so the below-2 test compares the money
                        ' figure, and any amount of 2 or more takes the cap of 10 minimum wages.
                        If .Item("17B").Cap1 < 2 Then
                            If .Item("17B").Total / 2 > mSOLDIARIOMIN * 5 Then
                                .Item("17B").Exento = mSOLDIARIOMIN * 5
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        Else
                            If .Item("17B").Total / 2 > mSOLDIARIOMIN * 10 Then
                                .Item("17B").Exento = mSOLDIARIOMIN * 10
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        End If

                        ' Adds to the EX17 total shared with concepts 17 and 17A.
                        .Item("EX17").Total = .Item("EX17").Total + .Item("17B").Exento
                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same computation as p_17_FESTIVOTRABAJADO_ for concept 18, with the exempt part kept in
    ''' EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSOLDIARIOMIN As Double

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    mSOLDIARIOMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario + .Item("18").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total

                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > mSOLDIARIOMIN * 5 Then
                            .Item("18").Exento = mSOLDIARIOMIN * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > mSOLDIARIOMIN * 10 Then
                            .Item("18").Exento = mSOLDIARIOMIN * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is overwritten rather than accumulated, so it holds only this call's
                    ' exempt part.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Cap2 or, when it is zero, Cap1 gives a count that is paid at the daily salary times the
    ''' PrimaDominical factor, with one minimum daily wage per unit of that count exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSOLDIARIOMIN As Double

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("19").Capturado Then

                        ' Workers whose type, department or position appears in the no-pay
                        ' parameter lists, or who rest on DOMINGO, have Cap1 cleared; Cap2 is
                        ' never cleared here.
                        If .Item("19").Cap1 <> 0 Then
                            ' InStr returns a position, and any nonzero value counts as True.
                            ' A worker's code matches only as a whole entry of the list.
                            If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Cap1 = 0.0#
                            End If
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Cap1 = 0.0#
                            End If
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Cap1 = 0.0#
                            End If
                            ' Either rest-day field being DOMINGO after trimming clears Cap1.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Cap1 = 0.0#
                            End If
                        End If
                        ' A nonzero Cap2 takes precedence over Cap1; for Cap2 2, SueldoDiario 400,
                        ' PrimaDominical 0.25 and minimum wage 150, Total is 200, under the cap of
                        ' 300, so all 200 is exempt and nothing goes into PGR1.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mSOLDIARIOMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' Above the cap only the excess enters PGR1: with SueldoDiario 2000 in
                            ' the same case Total is 1000, EX19 becomes 300 and PGR1 grows by 700.
                            If .Item("19").Total > mSOLDIARIOMIN * .Item("19").Cap2 Then
                                .Item("EX19").Total = (mSOLDIARIOMIN * .Item("19").Cap2)
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mSOLDIARIOMIN * .Item("19").Cap2))
                                .Item("19").Exento = mSOLDIARIOMIN * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            ' Reached only when Cap2 is zero; a Cap1 cleared by the checks above
                            ' leaves Total and EX19 as they were.
                            If .Item("19").Cap1 <> 0 Then
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                mSOLDIARIOMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > mSOLDIARIOMIN * .Item("19").Cap1 Then
                                    .Item("EX19").Total = (mSOLDIARIOMIN * .Item("19").Cap1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mSOLDIARIOMIN * .Item("19").Cap1))
                                    .Item("19").Exento = mSOLDIARIOMIN * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                    ' EXEN accumulates EX19 even when 19 was not captured, using whatever EX19
                    ' holds at that point.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays vacation days either from capture (Cap1 days at the daily salary, or Cap2 as an amount)
    ''' or, without capture, from the day count held in DVAC, which it mirrors into Cap1 for the 20B
    ''' and 20C methods.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************************************
        '$20 = Vacaciones
        '************************************************************************************************
        '----------------------------------------------------------------------------------------------
        ' @VACAS - NUMERO DE DIAS DE VACACIONES QUE LE CORRESPOEDEN AL TRABAJADOR.
        ' @$20 - IMPORTE POR VACACIONES DEL TRABAJADOR.
        '----------------------------------------------------------------------------------------------

        Dim mVACAS As Double   'Para calcular los dias de SDO no Gozados
        Dim i As Integer
        Dim mMSG As String
        Dim mDIASREALES As Double

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    mVACAS = 0
                    mDIASREALES = 0

                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            'Guardamos los días vía una percepción
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                            .Item("DVAC").Total = .Item("20").Cap1
                        Else
                            ' Cap2 is a fixed amount used only when Cap1 is zero; if both are
                            ' zero, Total keeps its previous value.
                            If .Item("20").Cap2 <> 0 Then
                                .Item("20").Total = .Item("20").Cap2
                            End If
                        End If
                    Else
                        ' Without capture, DVAC.Total must be positive; otherwise Total, Cap1 and
                        ' Cap2 are left unchanged.
                        If .Item("DVAC").Total > 0 Then
                            mVACAS = .Item("DVAC").Total
                            If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then ' Sindicalizados cobran un adicional
                                ' For 6 days Cap2 becomes 6.9996, but the paid Total stays 6 times
                                ' the daily salary; the extra fraction is computed again and paid
                                ' by p_20C_VACACIONSEPTIMODIA.
                                mDIASREALES = mVACAS * 1.1666
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mVACAS
                                .Item("20").Cap1 = mVACAS
                                .Item("20").Cap2 = mDIASREALES
                            Else
                                mDIASREALES = 0
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mVACAS
                                .Item("20").Cap1 = mVACAS
                                .Item("20").Cap2 = mDIASREALES
                            End If

                        End If

                    End If

                    ' The whole vacation pay is taxable and goes into PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total


                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays vacation days not taken, from captured Cap1 days or else from the DVAC day count, and
    ''' keeps the day count in step between 20A and DVAC.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim i As Integer
        Dim mMSG As String

        Try

            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        ' DVAC.Cap1 follows 20A.Cap1 even when it is zero, so a captured zero
                        ' clears it.
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    'No hay faltas pero hay dias de vacaciones no dipfrutadas en otro periodo

                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    ' Cap1 gets the DVAC day count so p_20B_GRATIF_X_VACACIONES can read it; a
                    ' DVAC.Total of zero gives zero pay.
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' Total is cleared first so non-qualifying workers get zero; their Exento and
                ' Gravado are not touched.
                .Item("20B").Total = 0
                ' Only the whole codes SA and SE qualify; an empty or partial TipoFactor does not.
                If InStr(",SA,SE,", "," & mTRABAJADOR.TipoFactor.Trim & ",") > 0 Then

                    If .Item("20B").Capturado Then
                        .Item("20B").Total = .Item("20B").Cap1
                    Else
                        ' Pays 6 per vacation day using Cap1 of 20 and 20A, so those methods must
                        ' run first; 6 and 2 days give 6 * 8 = 48.
                        .Item("20B").Total = 6 * (.Item("20").Cap1 + .Item("20A").Cap1)
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20B").Total

                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDIASREALES As Double

        Try

            With mCONCEPTOS
                ' Only periods whose category starts with S get this concept; others add nothing
                ' to PGR1 and leave 20C as it was.
                If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                    If .Item("20C").Capturado Then
                        ' A captured Cap1 is the amount itself and is not added to SEPD.
                        .Item("20C").Total = .Item("20C").Cap1
                    Else
                        ' The extra fraction is 0.1666 of 20.Cap1; 6 days give 0.9996 days, which
                        ' are paid at the daily salary and accumulated in SEPD.
                        mDIASREALES = .Item("20").Cap1 * 1.1666 - .Item("20").Cap1
                        .Item("20C").Cap1 = mDIASREALES
                        .Item("20C").Total = mDIASREALES * mTRABAJADOR.SueldoDiario
                        .Item("SEPD").Total = .Item("SEPD").Total + mDIASREALES
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20C").Total

                    .Item("20C").Exento = 0
                    .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured premium is exempt up to 15 minimum daily wages, with only the excess added to
    ''' PGR1; without capture the work goes to one of three routines chosen by TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mPVACATOPE As Double
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("21").Capturado Then

                        If .Item("21").Cap1 <> 0 Then
                            ' Cap1 days at the daily salary times the worker's premium percent: 6
                            ' days, 500 and 25 give 750.
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else
                            If .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                ' With Cap1 and Cap2 both zero, Cap3 is taken as the amount.
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If


                        ' With a minimum wage of 100 the cap is 1500, so the 750 above is all
                        ' exempt and adds nothing to PGR1.
                        mPVACATOPE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("21").Total > mPVACATOPE And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mPVACATOPE
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - mPVACATOPE)
                            .Item("21").Total = .Item("21").Total
                            .Item("21").Exento = mPVACATOPE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' At or below the cap the whole premium is exempt and Gravado is zero.
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        ' Any TipoPrimaVacacional other than P, A or C computes nothing for
                        ' concept 21 in this call.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            'PRIMA VACACIONAL CALCULADA PROPORCIONAL
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            'PRIMA VACACIONAL CALCULADA A PARTIR DE LAS VACACIONES OTORGADAS (SE PUEDE TOMAR EN CUENTA EL ANIVERSARIO DEL TRABAJADOR)
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function


End Class
