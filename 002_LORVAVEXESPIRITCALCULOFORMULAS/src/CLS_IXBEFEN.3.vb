' Computes a worker's payroll concepts one method per concept key, using the worker's daily wage,
' captured values and the period. Each method reads the concept's Cap1 and Cap2 and its Capturado
' flag from the shared concept collection, writes Total, Exento and Gravado back into the same
' entry, and adds results to running entries such as PGR1, EX17, EX19, EXEN and SEPD. No method
' sets a return value, so results reach the caller only through these concept objects. Order
' matters: the 20B and 20C methods read Cap1 values that the 20 and 20A methods write, and 20A and
' 20 share the DVAC entry. Any exception is shown in a message box and the method returns, keeping
' whatever it had assigned before the failure.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_IXBEFEN 
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays Cap1 shifts at twice the daily wage plus the flat amount in Cap2, all taxable; e.g.
    ''' Cap1 = 3, SueldoDiario = 200 and Cap2 = 50 give 3 × 400 + 50 = 1250.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS

            ' Both branches yield Cap1 times twice the daily wage, because a zero Cap1 gives a
            ' zero Total either way.
            If con("15").Capturado = True Then
                If Not con("15").Cap1 = 0 Then
                    con("15").Total = (con("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                Else
                    con("15").Total = 0
                End If
            Else
                con("15").Total = con("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            con("15").Total += con("15").Cap2
            ' PGR1 is a running sum shared by several methods here, so each call adds this
            ' concept's Total once more.
            con("PGR1").Total += con("15").Total

            con("15").Exento = 0
            con("15").Gravado = con("15").Total - con("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the captured Cap1 amount as is, with nothing exempt.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS

            ' When nothing was captured, Total keeps whatever value it already had, and that value
            ' is still added to PGR1 below.
            If con("15A").Capturado Then
                con("15A").Total = con("15A").Cap1
            End If

            con("PGR1").Total += con("15A").Total
            con("15A").Exento = 0
            con("15A").Gravado = con("15A").Total - con("15A").Exento
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at the daily wage plus the amount in Cap2, all taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS

            ' With a zero Cap1 the earlier Total is kept rather than cleared, and Cap2 is added on
            ' top of it.
            If Not con("16").Cap1 = 0 Then
                con("16").Total = (con("16").Cap1 * tr.SueldoDiario)
            End If

            con("16").Total += con("16").Cap2
            con("PGR1").Total += con("16").Total
            con("16").Exento = 0
            con("16").Gravado = con("16").Total - con("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes Cap1 straight through as the amount, whether or not it was captured, and adds it to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim tr As CLS_TRABAJADORc

        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS

            con("16A").Total = con("16A").Cap1
            con("PGR1").Total += con("16A").Total
            con("16A").Exento = 0
            con("16A").Gravado = con("16A").Total - con("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through as the 16A method: Cap1 becomes Total, it is added to PGR1 and it is all
    ''' taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS

            con("16B").Total = con("16B").Cap1
            con("PGR1").Total += con("16B").Total
            con("16B").Exento = 0
            con("16B").Gravado = con("16B").Total - con("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as the amount when Capturado is set; otherwise the existing Total is
    ''' kept and still added to PGR1.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS

            If con("16C").Capturado Then
                con("16C").Total = con("16C").Cap1
            End If
            con("PGR1").Total += con("16C").Total
            con("16C").Exento = 0
            con("16C").Gravado = con("16C").Total - con("16C").Exento
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbours, this concept takes its captured amount from Cap2, not Cap1.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS

            If con("16D").Capturado Then
                con("16D").Total = con("16D").Cap2
            End If
            con("PGR1").Total += con("16D").Total
            con("16D").Exento = 0
            con("16D").Gravado = con("16D").Total - con("16D").Exento
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double the daily wage plus Cap2, and exempts half the Total up to a cap of
    ''' 5 or 10 times sm.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double 'Salario minimo
        Dim pe As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS
            pe = mPERIODO
            ' sm is the amount returned by GetSalarioMinimo_ for this worker and period; it only
            ' sets the exemption cap.
            sm = GetSalarioMinimo_(tr, pe)

            con("17").Total = (con("17").Cap1 * tr.SueldoDiario * 2 + con("17").Cap2)
            con("PGR1").Total += con("17").Total
            con("17").Exento = 0

            ' Fewer than 2 days caps the exempt half at 5 × sm; e.g. Cap1 = 1, SueldoDiario = 300,
            ' Cap2 = 0 and sm = 250 give Total 600, half 300 < 1250, so 300 is exempt and 300
            ' taxable.
            If con("17").Cap1 < 2 Then
                If (con("17").Total / 2) > (sm * 5) Then
                    con("17").Exento = sm * 5
                Else
                    con("17").Exento = con("17").Total / 2
                End If
            Else
                ' From 2 days the cap is 10 × sm; e.g. Cap1 = 3 and SueldoDiario = 1000 give Total
                ' 6000, half 3000 > 2500 with sm = 250, so 2500 is exempt and 3500 taxable.
                If (con("17").Total / 2) > (sm * 10) Then
                    con("17").Exento = sm * 10
                Else
                    con("17").Exento = con("17").Total / 2
                End If
            End If
            ' EX17 accumulates, so the captured 17B method can add its exempt part to the same
            ' entry.
            con("EX17").Total += con("17").Exento
            con("17").Gravado = con("17").Total - con("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges Cap1 days at the daily wage as fully taxable and records the day count in DVAC, only
    ''' when captured; it does not touch PGR1.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double 'Salario minimo
        Dim pe As CLS_PERIODO
        Try
            con = mCONCEPTOS
            Dim tr As CLS_TRABAJADORc = mTRABAJADOR
            pe = mPERIODO
            sm = GetSalarioMinimo_(tr, pe)

            ' Exento and Gravado are reset first, so an uncaptured concept keeps its old Total but
            ' reports nothing taxable.
            con("17A").Exento = 0
            con("17A").Gravado = 0
            If con("17A").Capturado Then
                con("17A").Total = con("17A").Cap1 * tr.SueldoDiario
                ' DVAC.Total is overwritten here, not added to, and the vacation methods below
                ' read it as a day count.
                con("DFXV").Total = con("17A").Cap1
                con("17A").Gravado = con("17A").Total
            End If

        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured amount in Cap1 and applies the same half-of-Total exemption with a 5 or 10 ×
    ''' sm cap as the 17 method.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double 'Salario minimo
        Dim pe As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS
            pe = mPERIODO
            sm = GetSalarioMinimo_(tr, pe)

            ' Only a captured amount is added to PGR1; an uncaptured Total is left out of PGR1 but
            ' still goes through the exemption split below.
            If con("17B").Capturado Then
                con("17B").Total = con("17B").Cap1
                con("PGR1").Total += con("17B").Total
            End If
            con("17B").Exento = 0
            con("17B").Gravado = 0

            ' A zero Total skips the split, leaving both Exento and Gravado at zero.
            If Not con("17B").Total = 0 Then
                ' The same Cap1 that holds the amount is compared with 2 to choose between the 5 ×
                ' sm and 10 × sm caps.
                If con("17B").Cap1 < 2 Then
                    If (con("17B").Total / 2) > (sm * 5) Then
                        con("17B").Exento = sm * 5
                    Else
                        con("17B").Exento = con("17B").Total / 2
                    End If
                Else
                    If (con("17B").Total / 2) > (sm * 10) Then
                        con("17B").Exento = sm * 10
                    Else
                        con("17B").Exento = con("17B").Total / 2
                    End If
                End If
                con("EX17").Total += con("17B").Exento
                con("17B").Gravado = con("17B").Total - con("17B").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the 17 method: double daily wage per Cap1 day plus Cap2, half exempt up to 5 or
    ''' 10 × sm.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double 'Salario minimo
        Dim pe As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS
            pe = mPERIODO
            sm = GetSalarioMinimo_(tr, pe)

            con("18").Total = (con("18").Cap1 * tr.SueldoDiario * 2 + con("18").Cap2)
            con("PGR1").Total += con("18").Total
            con("18").Exento = 0

            If con("18").Cap1 < 2 Then
                If (con("18").Total / 2) > (sm * 5) Then
                    con("18").Exento = sm * 5
                Else
                    con("18").Exento = con("18").Total / 2
                End If
            Else
                If (con("18").Total / 2) > (sm * 10) Then
                    con("18").Exento = sm * 10
                Else
                    con("18").Exento = con("18").Total / 2
                End If
            End If

            ' EX18 is assigned rather than added to, so it holds only this call's exempt amount.
            con("EX18").Total = con("18").Exento
            con("18").Gravado = con("18").Total - con("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days × daily wage × gPARAMS02.PrimaDominical, exempting up to
    ''' sm per day, and can zero the day count for excluded workers.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double 'Salario minimo
        Dim pe As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            pe = mPERIODO
            con = mCONCEPTOS

            ' Nothing below runs unless the concept was captured, but the EX19 override and the
            ' EXEN sum at the end always run.
            If con("19").Capturado Then
                If Not con("19").Cap1 = 0 Then

                    ' Each list is matched by whole entry with commas on both sides of the key, so
                    ' a parameter list only matches its first and last entries if it also starts
                    ' and ends with a comma.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & tr.TipoTrabajador.Trim & ",") <> 0 Then
                        con("19").Cap1 = 0
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & tr.ClaveDepartamento.Trim & ",") <> 0 Then
                        con("19").Cap1 = 0
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & tr.ClavePuesto.Trim & ",") <> 0 Then
                        con("19").Cap1 = 0
                    End If

                    ' Workers whose rest day, in either slot, is DOMINGO get no premium days from
                    ' Cap1.
                    If tr.Descanso1.Trim = "DOMINGO" Or tr.Descanso2.Trim = "DOMINGO" Then
                        con("19").Cap1 = 0
                    End If


                End If

                ' A nonzero Cap2 is used as the day count instead of Cap1, and the exclusion
                ' checks above, which only zero Cap1, do not affect it.
                If Not con("19").Cap2 = 0 Then
                    con("19").Total = con("19").Cap2 * tr.SueldoDiario * gPARAMS02.PrimaDominical
                    sm = GetSalarioMinimo_(tr, pe)
                    ' A negative Total, such as a reversal, is treated as fully exempt with
                    ' nothing taxable.
                    If con("19").Total < 0 Then
                        con("EX19").Total = con("19").Total
                        con("19").Exento = con("19").Total
                        con("19").Gravado = 0
                    ElseIf (con("19").Total > 0) And (con("19").Total > (sm * con("19").Cap2)) Then
                        con("EX19").Total = sm * con("19").Cap2
                        con("19").Exento = sm * con("19").Cap2
                        con("19").Gravado = con("19").Total - con("19").Exento
                    Else
                        con("EX19").Total = con("19").Total
                        con("19").Exento = con("19").Total
                        con("19").Gravado = con("19").Total - con("19").Exento
                    End If
                Else
                    ' Same split on Cap1 days; e.g. Cap1 = 2, SueldoDiario = 400, PrimaDominical =
                    ' 0.25 and sm = 250 give Total 200 ≤ 500, so all of it is exempt.
                    If Not con("19").Cap1 = 0 Then
                        con("19").Total = (con("19").Cap1 * tr.SueldoDiario * gPARAMS02.PrimaDominical)
                        sm = GetSalarioMinimo_(tr, pe)

                        If con("19").Total > (sm * con("19").Cap1) Then
                            con("EX19").Total = sm * con("19").Cap1
                            con("19").Exento = sm * con("19").Cap1
                            con("19").Gravado = con("19").Total - con("19").Exento
                        Else
                            con("EX19").Total = con("19").Total
                            con("19").Exento = con("19").Total
                            con("19").Gravado = con("19").Total - con("19").Exento
                        End If
                    End If
                End If
            End If
            ' A captured EX19 replaces the computed exempt total before it is added to EXEN.
            If con("EX19").Capturado Then
                con("EX19").Total = con("EX19").Cap1
            End If
            con("EXEN").Total += con("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes a captured premium amount in Cap1 and a Sunday count in Cap2, splits it into exempt
    ''' and taxable parts, and adds the exempt part to EX19.
    ''' </summary>
    Public Function p_19A_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double ' Salario minimo
        Dim pe As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            pe = mPERIODO
            con = mCONCEPTOS

            If con("19A").Capturado Then
                con("19A").Total = con("19A").Cap1
                con("19A").Exento = 0
                con("19A").Gravado = con("19A").Total

                ' sm is only fetched when there is a Sunday count to scale it.
                If Not con("19A").Cap2 = 0 Then
                    sm = GetSalarioMinimo_(tr, pe)
                    ' The captured amount in Cap1 is exempt up to one minimum wage per Sunday in
                    ' Cap2; with Cap2 at zero, nothing is exempt and the whole amount is taxable.
                    If con("19A").Total > (sm * con("19A").Cap2) Then
                        con("EX19").Total += sm * con("19A").Cap2
                        con("19A").Exento = sm * con("19A").Cap2
                        con("19A").Gravado = con("19A").Total - con("19A").Exento
                    Else
                        ' EX19 is added to here, so it also keeps any exempt amount already placed
                        ' there for this run.
                        con("EX19").Total += con("19A").Total
                        con("19A").Exento = con("19A").Total
                        con("19A").Gravado = con("19A").Total - con("19A").Exento
                    End If
                End If
            End If
            ' EXEN receives all of EX19 as it stands after this method, including amounts set
            ' before it, and this runs even when 19A was not captured.
            con("EXEN").Total += con("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19A_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out vacation pay either from captured days or amount, or from the day count already in
    ''' DVAC.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dVacResta As Double
        Dim BonoSeptimoDia As Double
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim dia As Integer
        Dim sql As String
        Dim pe As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try
            tr = mTRABAJADOR
            con = mCONCEPTOS
            pe = mPERIODO

            BonoSeptimoDia = 0
            dVacResta = 0

            ' Captured days take priority: they are paid at the daily wage and copied into DVAC;
            ' with zero days, Cap2 is taken as a flat amount and DVAC is left alone.
            If con("20").Capturado Then
                If Not con("20").Cap1 = 0 Then
                    con("20").Total = con("20").Cap1 * tr.SueldoDiario
                    con("DVAC").Cap1 = con("20").Cap1
                    con("DVAC").Total = con("20").Cap1
                Else
                    ' If both Cap1 and Cap2 are zero, Total keeps its previous value.
                    If Not con("20").Cap2 = 0 Then
                        con("20").Total = con("20").Cap2
                    End If
                End If
            Else
                ' Uncaptured vacation relies on DVAC.Total, set earlier for example by the 17A
                ' method; at zero or below, Total is left as it was.
                If con("DVAC").Total > 0 Then
                    dVacResta = con("DVAC").Total
                    ' For a period category starting with "S", Cap2 stores days × 1.1666; e.g. 6
                    ' days store 6.9996, while Total is still only days × daily wage.
                    If Mid(pe.Categoria, 1, 1) = "S" Then
                        BonoSeptimoDia = dVacResta * 1.1666
                        con("20").Total = tr.SueldoDiario * dVacResta
                        con("20").Cap1 = dVacResta
                        con("20").Cap2 = BonoSeptimoDia
                    Else
                        BonoSeptimoDia = 0
                        con("20").Total = tr.SueldoDiario * dVacResta
                        con("20").Cap1 = dVacResta
                        con("20").Cap2 = BonoSeptimoDia
                    End If
                End If
            End If
            ' Vacation pay is always fully taxable here.
            con("20").Exento = 0
            con("20").Gravado = con("20").Total - con("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays unused vacation days either from captured Cap1 or from the day count in DVAC.Total,
    ''' fully taxable.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dia As Integer
        Dim sql As String
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS

            ' A captured value, including zero, is copied into DVAC.Cap1, but DVAC.Total, which
            ' the uncaptured branch reads, is not changed.
            If con("20A").Capturado Then
                If Not con("20A").Cap1 = 0 Then
                    con("20A").Total = con("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    con("DVAC").Cap1 = con("20A").Cap1
                Else
                    con("20A").Total = 0
                    con("DVAC").Cap1 = con("20A").Cap1
                End If
            Else
                ' Uncaptured, the DVAC day count becomes both the paid days in Cap1 and the basis
                ' of Total.
                con("20A").Total = (mTRABAJADOR.SueldoDiario * con("DVAC").Total)
                con("20A").Cap1 = con("DVAC").Total
            End If
            con("20A").Exento = 0
            con("20A").Gravado = con("20A").Total - con("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a bonus only for factor types SA and SE; for other types Total is zeroed and Exento and
    ''' Gravado keep their previous values.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            Dim tr As CLS_TRABAJADORc = mTRABAJADOR

            con("20B").Total = 0

            ' The factor type is matched as a whole entry of the list "SA,SE", with commas on
            ' both sides of the key.
            If InStr(",SA,SE,", "," & tr.TipoFactor.Trim & ",") <> 0 Then
                If con("20B").Capturado Then
                    con("20B").Total = con("20B").Cap1
                Else
                    ' Uncaptured, the bonus is 6 per vacation day taken from the Cap1 of 20 and
                    ' 20A, so those methods must run first; e.g. 5 and 2 days give 42.
                    con("20B").Total = 6 * (con("20").Cap1 + con("20A").Cap1)
                End If
                con("20B").Exento = 0
                con("20B").Gravado = con("20B").Total - con("20B").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For "S" periods, adds the extra fraction of a day that the 1.1666 factor puts on the
    ''' vacation days in 20.Cap1 and pays it at the daily wage.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim tr As CLS_TRABAJADORc
        Dim bono7 As Double
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim pe As CLS_PERIODO
        Try
            con = mCONCEPTOS
            tr = mTRABAJADOR
            pe = mPERIODO

            ' Outside "S" categories nothing is written, so earlier Total, Exento and Gravado
            ' values stay.
            If Mid(pe.Categoria, 1, 1) = "S" Then
                If con("20C").Capturado Then
                    con("20C").Total = con("20C").Cap1
                Else
                    ' bono7 is Cap1 × 0.1666; e.g. 6 days give 0.9996, and with SueldoDiario = 300
                    ' the Total is 299.88.
                    bono7 = ((con("20").Cap1) * 1.1666) - con("20").Cap1
                    con("20C").Cap1 = bono7
                    con("20C").Total = bono7 * tr.SueldoDiario
                    ' SEPD accumulates the extra days, not money, and is only fed when 20C was not
                    ' captured.
                    con("SEPD").Total += bono7
                End If
                con("20C").Exento = 0
                con("20C").Gravado = con("20C").Total - con("20C").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function
End Class
