' Computes earnings concepts for one worker's payroll. Each formula reads the captured inputs of
' its concept (Cap1, Cap2, Capturado) from the concept collection, derives Total, and splits it
' into Exento and Gravado on the same entry. The collection is shared state: several formulas also
' add their results into running entries such as PGR1, EXEN and EX17, so running a formula twice
' on the same collection adds twice. Day-count entries such as DVIG, DVAC, DPEND and DIASC must
' already hold their totals before the formulas that read them run. Any exception is shown in a
' message box and the function ends with earlier writes left in place and no return value set, so
' it returns Nothing.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.Planillas

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

#Region " FORMULAS "

    ''' <summary>
    ''' Pays Cap1 days at the worker's daily wage plus Cap2 as a fixed amount, all of it taxed, and
    ''' adds the result into PGR1. For example, Cap1 = 2, SueldoDiario = 300 and Cap2 = 50 give 2 ×
    ''' 300 + 50 = 650.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '---------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Cap1 is zero the Total is not reset here, so Cap2 is added to whatever
                    ' Total the entry already holds.
                    If .Item("12").Cap1 <> 0 Then _
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("12").Total += .Item("12").Cap2
                    ' PGR1 accumulates with +=, so it must hold its starting value before the
                    ' first formula adds to it, and each formula must run only once per
                    ' calculation.
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured Cap1 as the amount only when Capturado is set; otherwise the Total
    ''' already on the entry is kept. The amount is fully taxed and added into PGR1.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("12A").Capturado Then _
                .Item("12A").Total = .Item("12A").Cap1
                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 when Capturado is set; otherwise it computes an amount from the
    ''' worker's ClavePuesto, TipoFactor and day counts. The result is fully taxed and is not added
    ''' into PGR1 here.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '--------------------------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO
            ' Days counted toward the payment are the sum of four day-count entries, which must
            ' already be calculated.
            Dim mDias As Double = mCONCEPTOS.Item("DVIG").Total + _
                                  mCONCEPTOS.Item("DVAC").Total + _
                                  mCONCEPTOS.Item("DPEND").Total + _
                                  mCONCEPTOS.Item("DIASC").Total

            ' Any nonzero sum of these nine day entries removes the payment for the "XXXXX" job
            ' key below; the SA branch does not use this sum.
            Dim mDiasF As Double = mCONCEPTOS.Item("DINCAP").Total + _
                                   mCONCEPTOS.Item("DIASF").Total + _
                                   mCONCEPTOS.Item("DIASJ").Total + _
                                   mCONCEPTOS.Item("DIASM").Total + _
                                   mCONCEPTOS.Item("DIAST").Total + _
                                   mCONCEPTOS.Item("DIASP").Total + _
                                   mCONCEPTOS.Item("DIASR").Total + _
                                   mCONCEPTOS.Item("DIASS").Total + _
                                   mCONCEPTOS.Item("DIASX").Total

            With mCONCE
                If .Item("13").Capturado Then
                    .Item("13").Total = .Item("13").Cap1
                Else
                    ' Stays 0 when no branch assigns it, so a job key outside both rules yields a
                    ' Total of 0.
                    Dim mImporte As Double

                    With mTRAB
                        If mTRAB.ClavePuesto.Trim = "XXXXX" Then
                            ' The rate per period day is multiplied by the counted days. For
                            ' example, Dias = 7 and mDias = 7 give 16 / 7 × 7 = 16. Because the
                            ' division is on Double, Dias = 0 produces Infinity or NaN rather than
                            ' an exception.
                            mImporte = 16 / mPERIO.Dias
                            mImporte = IIf(mDiasF > 0, 0, mImporte * mDias)
                        Else
                            If mTRAB.TipoFactor.Trim = "SA" Then
                                ' The key is wrapped in commas and the list begins and ends with
                                ' one, so only a whole entry matches. For example, "0020" finds
                                ' nothing, while "00203" matches. InStr returns 0 when the key is
                                ' absent.
                                If InStr(",00203,00204,00205,00402,00403,00404,00405," & _
                                         "00406,00410,01306,01307,01308,02812,02813,02814," & _
                                         "03101,03102,03103,04510,04511,04512,06002,06003," & _
                                         "06004,06301,06302,06303,06614,06905,06906,06907," & _
                                         "07607,07608,07609,07706,07707,07708,14201,14202," & _
                                         "14203,14204,14801,14802,14803,01865,01864,01863," & _
                                         "01866,01867,01868,01869,018610,018611,06641,2010," & _
                                         "2011,2012,20203,20206,20207,01306,01307,01308,01401," & _
                                         "01402,01403,", "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then
                                    ' For example, Dias = 14 and mDias = 10 give 148.5 / 14 × 10 ≈
                                    ' 106.07.
                                    mImporte = 148.5 / mPERIO.Dias
                                    mImporte = mImporte * mDias
                                End If
                            End If
                        End If
                    End With

                    .Item("13").Total = mImporte
                End If

                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Treats Cap1 as the taxed part and Cap2 as the exempt part. Total is their sum, and each part
    ''' is added into PGR1 and EXEN respectively. For example, Cap1 = 1000 and Cap2 = 200 give a
    ''' Total of 1200, with PGR1 increased by 1000 and EXEN by 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Both locals start at 0, so a zero Cap1 or Cap2 contributes nothing to its part.
        Dim mTotalGrav As Double, mTotalExen As Double
        '-----------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then _
                    mTotalGrav = .Item("14").Cap1

                If .Item("14").Cap2 <> 0 Then _
                    mTotalExen = .Item("14").Cap2

                .Item("14").Total = mTotalGrav + mTotalExen
                .Item("PGR1").Total += mTotalGrav
                .Item("EXEN").Total += mTotalExen
                .Item("14").Exento = mTotalExen
                .Item("14").Gravado = mTotalGrav
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at twice the daily wage plus Cap2, fully taxed and not added into PGR1. For
    ''' example, Cap1 = 1, SueldoDiario = 300 and Cap2 = 20 give 620.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '--------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added after the day amount, so it is paid even when Cap1 is zero.
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as the amount when Capturado is set, otherwise keeps the existing
    ''' Total. The amount is fully taxed and added into PGR1.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("15A").Capturado Then _
                .Item("15A").Total = .Item("15A").Cap1
                .Item("PGR1").Total += .Item("15A").Total
                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays either a captured figure or a rate chosen by job key, prorated over the days worked in
    ''' the period. The result is fully taxed and not added into PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '------------------------------------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO

            Dim mTotalTrabajado As Double

            With mCONCE
                If .Item("16").Capturado Then
                    ' When both captured values are nonzero, Cap2 wins as a fixed amount because
                    ' it is applied second. For example, Cap1 = 2 and Cap2 = 500 give 500.
                    If .Item("16").Cap1 <> 0 Then
                        mTotalTrabajado = .Item("16").Cap1 * mTRAB.SueldoDiario
                    End If
                    If .Item("16").Cap2 <> 0 Then
                        mTotalTrabajado = .Item("16").Cap2
                    End If
                Else
                    Dim mDiasTrabajados As Double
                    Dim mTopeDias As Double = mPERIODO.Dias
                    Dim cadena As String

                    ' Worked days are capped at the period length before DPEND is added, so DPEND
                    ' can push the count back above the period length; a negative result is raised
                    ' to 0. For example, Dias = 7, a sum of 8 capped to 7, and DPEND = -2 give 5.
                    mDiasTrabajados = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total)
                    mDiasTrabajados = IIf(mDiasTrabajados > mTopeDias, mTopeDias, mDiasTrabajados)
                    mDiasTrabajados = mDiasTrabajados + mCONCEPTOS.Item("DPEND").Total
                    mDiasTrabajados = IIf(mDiasTrabajados < 0, 0, mDiasTrabajados)

                    ' The surrounding commas make a key match only a whole entry in a list, as
                    ' each list also begins and ends with a comma.
                    cadena = "," & mTRAB.ClavePuesto.Trim & ","

                    ' Intensidad de Trabajo de 250 % de 07 DIAS

                    If InStr(",00205,20207,00602,04509,00207,01308,01403,", cadena.Trim) Then

                        ' The lists are tested in order and each match overwrites mTotalTrabajado,
                        ' so a key in several lists takes the rate of the last one, and a key in
                        ' no list leaves the amount at 0. Any InStr position above 0 counts as a
                        ' match. For example, Dias = 7 and 5 worked days give 250 / 7 × 5 ≈
                        ' 178.57.
                        mTotalTrabajado = (250 / mPERIO.Dias)
                        mTotalTrabajado = mTotalTrabajado * mDiasTrabajados

                    End If

                    ' Intensidad de Trabajo de 250 % de 07 DIAS

                    If InStr(",01308,02814,06907,07609,07708,00205,00404,03103," & _
                        "04512,06004,06303,14203,14208,14803,01866,018611,2012,", cadena.Trim) Then

                        mTotalTrabajado = (250 / mPERIO.Dias)
                        mTotalTrabajado = mTotalTrabajado * mDiasTrabajados

                    End If

                    ' Intensidad de Trabajo de 500 % de 07 DIAS

                    If InStr(",00204,20206,00604,02211,10101,01307,01402,", cadena.Trim) Then

                        mTotalTrabajado = (500 / mPERIO.Dias)
                        mTotalTrabajado = mTotalTrabajado * mDiasTrabajados

                    End If

                    ' Intensidad de Trabajo de 500 % de 07 DIAS

                    If InStr(",01307,02813,02212,06906,07608,07707,00204,00403," & _
                        "03102,04511,06003,06302,14202,14207,14802,01867,018610,10105,", cadena.Trim) Then

                        mTotalTrabajado = (500 / mPERIO.Dias)
                        mTotalTrabajado = mTotalTrabajado * mDiasTrabajados

                    End If

                    ' Intensidad de Trabajo de 750 % de 07 DIAS

                    If InStr(",20203,00206,00203,14314,01306,02812,06905,07607,07706,00203,00402," & _
                        "00406,00411,03101,04510,06002,06301,14201,14801,14204,01868,01869," & _
                        "06641,2010,01501,01502,01503,04701,19803,06701,06702,018614,018615," & _
                        "018616,018617,01501,01502,01503,01505,01506,01306,01401,", cadena.Trim) Then

                        ' For example, Dias = 7 and 5 worked days give 750 / 7 × 5 ≈ 535.71.
                        mTotalTrabajado = (750 / mPERIO.Dias)
                        mTotalTrabajado = mTotalTrabajado * mDiasTrabajados

                    End If

                    ' Faltas no se pagan

                    If .Item("DIASF").Total + _
                       .Item("DIASS").Total <> 0 Then
                        ' This check runs after all rate lists, so any nonzero sum of DIASF and
                        ' DIASS cancels whichever rate was matched.
                        mTotalTrabajado = 0
                    End If
                End If

                ' The captured branch also reaches this line; if both Cap1 and Cap2 are zero
                ' there, Total becomes 0.
                .Item("16").Total = mTotalTrabajado

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as the amount when Capturado is set, otherwise keeps the existing
    ''' Total. The amount is fully taxed and not added into PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        '-------------------------------------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCE
                If .Item("16A").Capturado Then _
                    .Item("16A").Total = .Item("16A").Cap1

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total without checking Capturado, so a zero Cap1 clears any earlier Total.
    ''' The amount is fully taxed and added into PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        '--------------------------------------------------------------------------------------
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as the amount when Capturado is set, otherwise keeps the existing
    ''' Total. The amount is fully taxed and added into PGR1.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("16C").Capturado Then _
                .Item("16C").Total = .Item("16C").Cap1
                .Item("PGR1").Total += .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as the amount when Capturado is set, otherwise keeps the existing
    ''' Total. The amount is fully taxed and added into PGR1.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("16D").Capturado Then _
                .Item("16D").Total = .Item("16D").Cap1
                .Item("PGR1").Total += .Item("16D").Total
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double the daily wage plus Cap2 and adds the total into PGR1. Half the
    ''' total is exempt, capped at 5 daily reference values when Cap1 is below 2 and at 10
    ''' otherwise, and the exempt part is added into EX17. For example, with a reference of 100,
    ''' Cap1 = 1, SueldoDiario = 400 and Cap2 = 0 give a Total of 800, half 400 and a cap of 500, so
    ''' Exento is 400 and Gravado 400. At SueldoDiario = 600 the half is 600, so Exento stops at
    ''' 500.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '-----------------------------------------------------------------------------
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO

            ' Only AplicaUma = "SI" selects UMA_Diario; any other value selects SalarioMinimoDf.
            Dim mMinimoSalario As Double = IIf(mCONCE.Item("17").AplicaUma = "SI", _
                                               gPARAMS02.UMA_Diario, _
                                               gPARAMS02.SalarioMinimoDf)

            With mCONCE
                .Item("17").Total = (.Item("17").Cap1 * mTRAB.SueldoDiario) * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > (mMinimoSalario * 5) Then
                        .Item("17").Exento = (mMinimoSalario * 5)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > (mMinimoSalario * 10) Then
                        .Item("17").Exento = (mMinimoSalario * 10)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                .Item("EX17").Total += .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When Capturado is set, pays Cap1 days at the daily wage and records the day count in DFXV;
    ''' otherwise the existing Total is kept. A worker earning no more than the daily reference has
    ''' the whole total exempt; above it, the half-capped-at-5-or-10 rule of concept 17 applies. The
    ''' total is not added into PGR1, while the exempt part is added into EX17.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim mPERIO As CLS_PERIODO = mPERIODO

            Dim mMinimoSalario As Double = IIf(mCONCE.Item("17A").AplicaUma = "SI", _
                                               gPARAMS02.UMA_Diario, _
                                               gPARAMS02.SalarioMinimoDf)

            With mCONCE
                If .Item("17A").Capturado Then
                    .Item("17A").Total = (.Item("17A").Cap1 * mTRAB.SueldoDiario)
                    .Item("DFXV").Total = .Item("17A").Cap1
                End If
                ' Both parts are reset first, so a zero Total ends with Exento and Gravado at 0
                ' and EX17 unchanged.
                .Item("17A").Exento = 0
                .Item("17A").Gravado = 0
                If .Item("17A").Total <> 0 Then

                    ' For example, with a reference of 100, Cap1 = 1 and SueldoDiario = 90 give a
                    ' Total of 90, all of it exempt.
                    If mTRAB.SueldoDiario <= mMinimoSalario Then

                        .Item("17A").Exento = .Item("17A").Total
                        .Item("17A").Gravado = 0

                    Else
                        If .Item("17A").Cap1 < 2 Then

                            If .Item("17A").Total / 2 > (mMinimoSalario * 5) Then

                                .Item("17A").Exento = (mMinimoSalario * 5)

                            Else
                                .Item("17A").Exento = .Item("17A").Total / 2
                            End If

                        Else
                            If .Item("17A").Total / 2 > (mMinimoSalario * 10) Then
                                .Item("17A").Exento = (mMinimoSalario * 10)
                            Else
                                .Item("17A").Exento = .Item("17A").Total / 2
                            End If
                        End If

                        .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento

                    End If

                    .Item("EX17").Total += .Item("17A").Exento


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same exemption rule as 17A. When Capturado is set, however, the Total is Cap1
    ''' taken directly as an amount, and no day count is written to DFXV. The 5-or-10 cap tier is
    ''' still chosen by whether Cap1 is below 2.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        '-----------------------------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mMinimoSalario As Double = IIf(mCONCE.Item("17B").AplicaUma = "SI", _
                                               gPARAMS02.UMA_Diario, _
                                               gPARAMS02.SalarioMinimoDf)

            With mCONCE
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                ' A zero Total, such as an uncaptured entry with no earlier amount, leaves both
                ' parts at 0 and EX17 unchanged.
                If .Item("17B").Total <> 0 Then

                    If mTRAB.SueldoDiario <= mMinimoSalario Then

                        .Item("17B").Exento = .Item("17B").Total
                        .Item("17B").Gravado = 0

                    Else
                        If .Item("17B").Cap1 < 2 Then

                            If .Item("17B").Total / 2 > (mMinimoSalario * 5) Then

                                .Item("17B").Exento = (mMinimoSalario * 5)

                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If

                        Else
                            If .Item("17B").Total / 2 > (mMinimoSalario * 10) Then
                                .Item("17B").Exento = (mMinimoSalario * 10)
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        End If

                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

                    End If

                    .Item("EX17").Total += .Item("17B").Exento


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputes the total as Cap1 days at double the daily wage plus Cap2, regardless of
    ''' Capturado. The total is fully exempt at or below the daily reference; otherwise half of it
    ''' is exempt, capped at 5 or 10 reference values. It is not added into PGR1.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '-----------------------------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mMinimoSalario As Double = IIf(mCONCE.Item("18").AplicaUma = "SI", _
                                               gPARAMS02.UMA_Diario, _
                                               gPARAMS02.SalarioMinimoDf)
            With mCONCE
                .Item("18").Total = (.Item("18").Cap1 * mTRAB.SueldoDiario) * 2 + .Item("18").Cap2
                .Item("18").Exento = 0
                If mTRAB.SueldoDiario <= mMinimoSalario Then

                    .Item("18").Exento = .Item("18").Total
                    .Item("18").Gravado = 0

                Else
                    If .Item("18").Cap1 < 2 Then

                        If .Item("18").Total / 2 > (mMinimoSalario * 5) Then

                            .Item("18").Exento = (mMinimoSalario * 5)

                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If

                    Else
                        If .Item("18").Total / 2 > (mMinimoSalario * 10) Then
                            .Item("18").Exento = (mMinimoSalario * 10)
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End If
                ' EX18 is assigned, not accumulated, so it holds only this formula's exempt part.
                ' For example, with a reference of 100, Cap1 = 3, SueldoDiario = 800 and Cap2 = 0
                ' give a Total of 4800 and half 2400; since Cap1 is 2 or more the cap is 1000, so
                ' Exento is 1000.
                .Item("EX18").Total = .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Cap1 or Cap2 is nonzero or the entry is captured. Cap2 takes precedence and
    ''' skips every exclusion check, while Cap1 is used only after the worker passes the exclusion
    ''' lists and the rest-day check. Total is days × daily wage × gPARAMS02.PrimaDominical, and the
    ''' exempt part is capped at one daily reference per day and written to both Exento and EX19.
    ''' The total is not added into PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '-----------------------------------------------------------------------------
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mMinimoSalario As Double
            ' A captured entry with both Cap1 and Cap2 at zero passes this test but matches
            ' neither branch below, so nothing on the entry changes.
            If mCONCE.Item("19").Cap1 <> 0 Or _
                mCONCE.Item("19").Cap2 <> 0 Or
                mCONCE.Item("19").Capturado Then

                If mCONCE.Item("19").Cap2 <> 0 Then

                    ' For example, with PrimaDominical = 0.25, a reference of 100, Cap2 = 2 and
                    ' SueldoDiario = 400, the Total is 200 and the cap 200, so all of it is
                    ' exempt. At SueldoDiario = 600 the Total is 300 and Exento stops at 200.
                    mCONCE.Item("19").Total = mCONCE.Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                    ' The reference here is chosen by the Boolean Exento_UMA, not by AplicaUma as
                    ' in concepts 17, 17A, 17B and 18.
                    mMinimoSalario = IIf(mCONCE.Item("19").Exento_UMA, _
                                                       gPARAMS02.UMA_Diario, _
                                                       gPARAMS02.SalarioMinimoDf)

                    If mCONCE.Item("19").Total > (mMinimoSalario * mCONCE.Item("19").Cap2) Then
                        mCONCE.Item("EX19").Total = (mMinimoSalario * mCONCE.Item("19").Cap2)
                        mCONCE.Item("19").Exento = (mMinimoSalario * mCONCE.Item("19").Cap2)
                        mCONCE.Item("19").Gravado = mCONCE.Item("19").Total - mCONCE.Item("19").Exento
                    Else
                        mCONCE.Item("EX19").Total = mCONCE.Item("19").Total
                        mCONCE.Item("19").Exento = mCONCE.Item("19").Total
                        mCONCE.Item("19").Gravado = mCONCE.Item("19").Total - mCONCE.Item("19").Exento
                    End If

                ElseIf mCONCE.Item("19").Cap1 <> 0 Then


                    ' Each exclusion list in gPARAMS02 is matched with the key wrapped in commas,
                    ' so the list must begin and end with a comma for its first and last entries
                    ' to match. On a match the entry is marked not captured and the function exits
                    ' without touching Total, Exento, Gravado or EX19.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") Then
                        mCONCE.Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") Then
                        mCONCE.Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") Then
                        mCONCE.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose first or second rest day is "DOMINGO" is excluded in the same
                    ' way.
                    If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                        mCONCE.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' The same cap rule as in the Cap2 branch applies, with Cap1 as the day count.
                    mCONCE.Item("19").Total = mCONCE.Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                    mMinimoSalario = IIf(mCONCE.Item("19").Exento_UMA, _
                                                       gPARAMS02.UMA_Diario, _
                                                       gPARAMS02.SalarioMinimoDf)

                    If mCONCE.Item("19").Total > (mMinimoSalario * mCONCE.Item("19").Cap1) Then
                        mCONCE.Item("EX19").Total = (mMinimoSalario * mCONCE.Item("19").Cap1)
                        mCONCE.Item("19").Exento = (mMinimoSalario * mCONCE.Item("19").Cap1)
                        mCONCE.Item("19").Gravado = mCONCE.Item("19").Total - mCONCE.Item("19").Exento
                    Else
                        mCONCE.Item("EX19").Total = mCONCE.Item("19").Total
                        mCONCE.Item("19").Exento = mCONCE.Item("19").Total
                        mCONCE.Item("19").Gravado = mCONCE.Item("19").Total - mCONCE.Item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
