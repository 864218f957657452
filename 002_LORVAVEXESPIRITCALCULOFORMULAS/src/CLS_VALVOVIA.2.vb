' Computes individual pay concepts for one worker by reading captured inputs Cap1, Cap2 and Cap3
' from keyed items of a CLS_COLLECTION_CONCEPTOS and writing back each item's Total together with
' its split into Exento and a Gravado remainder. Methods without the R suffix add into the running
' total held in the PGR1 item, and p_14 and p_19 also add into EXEN. The worked-holiday and prima
' dominical methods keep their exempt part in the EX17, EX18 and EX19 items. The _R_ methods write
' only their own item, plus DVACR in the vacation case. Because PGR1 and EXEN are accumulated
' rather than assigned, each method must run once per calculation, and the vacation methods need
' DVAC or DVACR to hold its Total first. The functions return no value, so results exist only in
' the mutated items; any exception is shown in a MessageBox, and changes made before it stay in
' place.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DB_ACCESOS
Imports System.Math
Imports System.Data.OleDb


Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "RETROACTIVO"
    ''' <summary>
    ''' Splits the retroactive amount by input: Cap1 becomes the Gravado part, Cap2 the Exento part,
    ''' and Total is their sum. Only the Gravado part goes to PGR1 and only the Exento part to EXEN.
    ''' Example: Cap1 = 500 and Cap2 = 200 give Total 700, PGR1 +500 and EXEN +200. The zero checks
    ''' change nothing, since the locals start at 0.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PAGO_GRAVADO As Double
            Dim PAGO_EXENTO As Double

            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    PAGO_GRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    PAGO_EXENTO = .Item("14").Cap2
                End If
                .Item("14").Total = PAGO_GRAVADO + PAGO_EXENTO
                .Item("PGR1").Total = .Item("PGR1").Total + PAGO_GRAVADO
                .Item("EXEN").Total = .Item("EXEN").Total + PAGO_EXENTO
                .Item("14").Exento = PAGO_EXENTO
                .Item("14").Gravado = PAGO_GRAVADO
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as p_14_RETROACTIVO_ on item 14R, but nothing is added to PGR1 or EXEN.
    ''' </summary>
    Function p_14_R_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PAGO_GRAVADO As Double
            Dim PAGO_EXENTO As Double

            With mCONCEPTOS
                If .Item("14R").Cap1 <> 0 Then
                    PAGO_GRAVADO = .Item("14R").Cap1
                End If
                If .Item("14R").Cap2 <> 0 Then
                    PAGO_EXENTO = .Item("14R").Cap2
                End If
                .Item("14R").Total = PAGO_GRAVADO + PAGO_EXENTO
                .Item("14R").Exento = PAGO_EXENTO
                .Item("14R").Gravado = PAGO_GRAVADO
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_R_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Pays Cap1 days at twice SueldoDiario plus Cap2 as a flat amount, all Gravado. The Capturado
    ''' branches give the same result, since Cap1 = 0 yields 0 either way. Example: Cap1 = 3,
    ''' SueldoDiario = 400 and Cap2 = 100 give 3 × 800 + 100 = 2500, which is added in full to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added after the multiplication, so it is never doubled.
                .Item("15").Total = .Item("15").Total + .Item("15").Cap2

                ' PGR1 receives the whole Total because Exento is always 0 here.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as p_15_TURNOS_DOBLES_ on item 15R, without touching PGR1.
    ''' </summary>
    Function p_15_R_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15R").Capturado = True Then
                    If .Item("15R").Cap1 <> 0 Then
                        .Item("15R").Total = .Item("15R").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15R").Total = 0
                    End If
                Else
                    .Item("15R").Total = .Item("15R").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15R").Total = .Item("15R").Total + .Item("15R").Cap2

                .Item("15R").Exento = 0
                .Item("15R").Gravado = .Item("15R").Total - .Item("15R").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_R_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at a single SueldoDiario plus Cap2 as a flat amount, all Gravado, and adds
    ''' the Total to PGR1. Example: Cap1 = 2, SueldoDiario = 350 and Cap2 = 50 give 750.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Total is only reassigned when Cap1 is nonzero. With Cap1 = 0, whatever Total
                ' already holds is kept and Cap2 is added onto it, so the item's Total must be
                ' cleared before the call for the result to equal Cap2.
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1 * oT.SueldoDiario
                End If
                .Item("16").Total = .Item("16").Total + .Item("16").Cap2

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_16_COMPENSACIONES_ on item 16R, including keeping the previous Total when
    ''' Cap1 is zero, but without touching PGR1.
    ''' </summary>
    Function p_16_R_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16R").Cap1 <> 0 Then
                    .Item("16R").Total = .Item("16R").Cap1 * oT.SueldoDiario
                End If
                .Item("16R").Total = .Item("16R").Total + .Item("16R").Cap2
                .Item("16R").Exento = 0
                .Item("16R").Gravado = .Item("16R").Total - .Item("16R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_R_COMPENSACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 as the finished amount, with no salary factor; Cap2 and the worker are not used.
    ''' The whole amount is Gravado and is added to PGR1.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_16A_EVENTOS_ on item 16AR, without touching PGR1.
    ''' </summary>
    Function p_16A_R_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                .Item("16AR").Total = .Item("16AR").Cap1
                .Item("16AR").Exento = 0
                .Item("16AR").Gravado = .Item("16AR").Total - .Item("16AR").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_R_EVENTOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_16A_EVENTOS_ applied to item 16B: Cap1 is the amount, it is all Gravado, and
    ''' it is added to PGR1.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_16B_PMOMES_ on item 16BR, without touching PGR1.
    ''' </summary>
    Function p_16B_R_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                .Item("16BR").Total = .Item("16BR").Cap1
                .Item("16BR").Exento = 0
                .Item("16BR").Gravado = .Item("16BR").Total - .Item("16BR").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_R_PMOMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at twice SueldoDiario plus Cap2, then exempts half of that Total. The
    ''' exemption is capped at 5 minimum salaries when Cap1 is under 2, and at 10 otherwise. Example
    ''' with SM = 250 and SueldoDiario = 400: Cap1 = 1 gives Total 800, and half of it, 400, is
    ''' under the cap of 1250, so Exento is 400 and Gravado 400. With SueldoDiario = 2000, Total is
    ''' 4000 and half is 2000, which exceeds 1250, so Exento is 1250 and Gravado 2750.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SM As Double
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim oP As CLS_PERIODO = mPERIODO

                ' SM comes from GetSalarioMinimo_ for this worker and period, and it sets the
                ' exemption cap.
                SM = GetSalarioMinimo_(oT, oP)

                'PAGO POR DIA TRABAJADO (ENTRE DIAS TRABAJADO = DIAS DEL PERIODO)
                .Item("17").Total = .Item("17").Cap1 * oT.SueldoDiario * 2 + .Item("17").Cap2
                ' The full Total, not just the Gravado part, goes into PGR1. EXEN is not updated
                ' here; the exempt part is kept separately in EX17.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total

                .Item("17").Exento = 0
                ' The comparison is strict, so a fractional count such as 1.5 still uses the 5 ×
                ' SM cap, while exactly 2 uses 10 × SM.
                If .Item("17").Cap1 < 2 Then

                    If .Item("17").Total / 2 > SM * 5 Then
                        .Item("17").Exento = SM * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If

                Else
                    If .Item("17").Total / 2 > SM * 10 Then
                        .Item("17").Exento = SM * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten, not accumulated, so it always mirrors this call's Exento.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_17_FESTIVOTRABAJADO_ on item 18: Cap1 days at twice SueldoDiario plus Cap2,
    ''' with the full Total into PGR1. Half is exempt, up to 5 × SM when Cap1 is under 2 or 10 × SM
    ''' otherwise, and the exempt part is copied into EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SM As Double
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim oP As CLS_PERIODO = mPERIODO

                SM = GetSalarioMinimo_(oT, oP)

                'PAGO POR DIA TRABAJADO (ENTRE DIAS TRABAJADO = DIAS DEL PERIODO)
                .Item("18").Total = .Item("18").Cap1 * oT.SueldoDiario * 2 + .Item("18").Cap2

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total

                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then

                    If .Item("18").Total / 2 > SM * 5 Then
                        .Item("18").Exento = SM * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If

                Else
                    If .Item("18").Total / 2 > SM * 10 Then
                        .Item("18").Exento = SM * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the prima dominical from one of three inputs chosen by priority. If Cap3 is set,
    ''' the Total is Cap2 Sundays × SueldoDiario × Cap3 as the rate. Otherwise, if Cap2 is set, it
    ''' is Cap2 Sundays × SueldoDiario × gPARAMS02.PrimaDominical. Otherwise it is Cap1 Sundays at
    ''' the same parameter rate, but only after the exclusion checks. In every branch Exento is the
    ''' Total capped at one SM per Sunday, only the excess goes to PGR1, and EX19 holds the Exento.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR

            Dim oP As CLS_PERIODO = mPERIODO
            Dim SM As Double
            With mCONCEPTOS

                ' When nothing is captured, the whole calculation is skipped, yet the step after
                ' the block still adds EX19's current Total to EXEN.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then

                    If .Item("19").Cap3 <> 0 Then
                        ' With Cap3 set but Cap2 at 0, the Total is 0, which is not above the cap,
                        ' so Exento and Gravado both become 0.
                        .Item("19").Total = .Item("19").Cap2 * oT.SueldoDiario * .Item("19").Cap3
                        SM = GetSalarioMinimo_(oT, oP)
                        ' Example: Cap2 = 2, SueldoDiario = 3000 and Cap3 = 0.25 give Total 1500.
                        ' With SM = 250 the cap is 500, so EX19 and Exento are 500, PGR1 rises by
                        ' 1000 and Gravado is 1000. With SueldoDiario = 400, the Total of 200
                        ' stays under the cap and is all exempt.
                        If .Item("19").Total > SM * .Item("19").Cap2 Then
                            .Item("EX19").Total = SM * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (SM * .Item("19").Cap2))
                            .Item("19").Exento = SM * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * oT.SueldoDiario * gPARAMS02.PrimaDominical
                        SM = GetSalarioMinimo_(oT, oP)
                        If .Item("19").Total > SM * .Item("19").Cap2 Then
                            .Item("EX19").Total = SM * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (SM * .Item("19").Cap2))
                            .Item("19").Exento = SM * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ' Only this Cap1 branch applies the exclusion lists and the rest-day check;
                    ' Cap2 and Cap3 inputs are paid without them.
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' The worker's code and the list (spaces removed) are both wrapped in
                        ' commas, so only a whole list entry matches, the first and last included.
                        ' A blank code matches nothing.
                        If oT.TipoTrabajador.Trim() <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & oT.TipoTrabajador.Trim() & ",") <> 0 Then
                            ' Each Exit Function here leaves the method before the EXEN update at
                            ' the end. Total, EX19, PGR1 and EXEN therefore keep whatever values
                            ' they had.
                            Exit Function
                        End If

                        If oT.ClaveDepartamento.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & oT.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        If oT.ClavePuesto.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & oT.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        ' A worker whose trimmed Descanso1 or Descanso2 equals DOMINGO gets no
                        ' premium through the Cap1 path.
                        If oT.Descanso1.Trim = "DOMINGO" Or oT.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * oT.SueldoDiario * gPARAMS02.PrimaDominical
                        SM = GetSalarioMinimo_(oT, oP)
                        If .Item("19").Total > SM * .Item("19").Cap1 Then
                            .Item("EX19").Total = SM * .Item("19").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (SM * .Item("19").Cap1))
                            .Item("19").Exento = SM * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
                ' Runs on every path that does not exit early, including the no-capture case. EX19
                ' must therefore be cleared or current before the call, or a stale amount is added
                ' to EXEN.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same three-way priority, exclusions and SM cap as p_19_PRIMA_DOMINICAL_, applied to item
    ''' 19R. Only the item's Total, Exento and Gravado are written; EX19, PGR1 and EXEN are
    ''' untouched.
    ''' </summary>
    Function p_19_R_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR

            Dim oP As CLS_PERIODO = mPERIODO
            Dim SM As Double
            With mCONCEPTOS

                If .Item("19R").Cap1 <> 0 Or .Item("19R").Cap2 <> 0 Or .Item("19R").Cap3 <> 0 Or .Item("19R").Capturado = True Then

                    If .Item("19R").Cap3 <> 0 Then
                        .Item("19R").Total = .Item("19R").Cap2 * oT.SueldoDiario * .Item("19R").Cap3
                        SM = GetSalarioMinimo_(oT, oP)
                        If .Item("19R").Total > SM * .Item("19R").Cap2 Then
                            .Item("19R").Exento = SM * .Item("19R").Cap2
                            .Item("19R").Gravado = .Item("19R").Total - .Item("19R").Exento
                        Else
                            .Item("19R").Exento = .Item("19R").Total
                            .Item("19R").Gravado = .Item("19R").Total - .Item("19R").Exento
                        End If
                    ElseIf .Item("19R").Cap2 <> 0 Then
                        .Item("19R").Total = .Item("19R").Cap2 * oT.SueldoDiario * gPARAMS02.PrimaDominical
                        SM = GetSalarioMinimo_(oT, oP)
                        If .Item("19R").Total > SM * .Item("19R").Cap2 Then
                            .Item("19R").Exento = SM * .Item("19R").Cap2
                            .Item("19R").Gravado = .Item("19R").Total - .Item("19R").Exento
                        Else
                            .Item("19R").Exento = .Item("19R").Total
                            .Item("19R").Gravado = .Item("19R").Total - .Item("19R").Exento
                        End If
                    ' As in the non-R method, the exclusion lists and the DOMINGO rest-day check
                    ' apply only when Cap1 is the input. An exclusion leaves 19R's previous values
                    ' in place.
                    ElseIf .Item("19R").Cap1 <> 0 Then

                        If oT.TipoTrabajador.Trim() <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & oT.TipoTrabajador.Trim() & ",") <> 0 Then
                            Exit Function
                        End If

                        If oT.ClaveDepartamento.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & oT.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        If oT.ClavePuesto.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & oT.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        If oT.Descanso1.Trim = "DOMINGO" Or oT.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        End If
                        .Item("19R").Total = .Item("19R").Cap1 * oT.SueldoDiario * gPARAMS02.PrimaDominical
                        SM = GetSalarioMinimo_(oT, oP)
                        If .Item("19R").Total > SM * .Item("19R").Cap1 Then
                            .Item("19R").Exento = SM * .Item("19R").Cap1
                            .Item("19R").Gravado = .Item("19R").Total - .Item("19R").Exento
                        Else
                            .Item("19R").Exento = .Item("19R").Total
                            .Item("19R").Gravado = .Item("19R").Total - .Item("19R").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_R_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays vacation days at SueldoDiario. The day count is the first nonzero of Cap1, Cap2 and
    ''' Cap3, or otherwise DVAC.Total when it is positive. The Total is added to PGR1 and is all
    ''' Gravado. Example: all caps are 0, DVAC.Total = 6 and SueldoDiario = 400, giving Total 2400
    ''' with Cap1 set to 6.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * oT.SueldoDiario

                    ' A captured Cap1 is copied into DVAC.Cap1, so DVAC.Cap1 carries the same day
                    ' count.
                    .Item("DVAC").Cap1 = .Item("20").Cap1
                Else
                    If .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("20").Cap3 <> 0 Then
                            .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                        Else
                            ' If every input is zero and DVAC.Total is not positive, Total is left
                            ' as it was. That existing value is still added to PGR1, so the item
                            ' must start cleared.
                            If .Item("DVAC").Total > 0 Then
                                .Item("20").Total = oT.SueldoDiario * .Item("DVAC").Total
                                ' Writing DVAC.Total back into Cap1 means a later run on the same
                                ' item finds Cap1 nonzero and takes the first branch.
                                .Item("20").Cap1 = .Item("DVAC").Total

                            End If
                        End If
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same day-count priority as p_20_VACACIONES_, using item 20R and DVACR. This includes copying
    ''' Cap1 into DVACR.Cap1 and writing DVACR.Total back into Cap1. Nothing is added to PGR1.
    ''' </summary>
    Function p_20_R_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                If .Item("20R").Cap1 <> 0 Then
                    .Item("20R").Total = .Item("20R").Cap1 * oT.SueldoDiario

                    .Item("DVACR").Cap1 = .Item("20R").Cap1
                Else
                    If .Item("20R").Cap2 <> 0 Then
                        .Item("20R").Total = .Item("20R").Cap2 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("20R").Cap3 <> 0 Then
                            .Item("20R").Total = .Item("20R").Cap3 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Item("DVACR").Total > 0 Then
                                .Item("20R").Total = oT.SueldoDiario * .Item("DVACR").Total
                                .Item("20R").Cap1 = .Item("DVACR").Total

                            End If
                        End If
                    End If
                End If

                .Item("20R").Exento = 0
                .Item("20R").Gravado = .Item("20R").Total - .Item("20R").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_R_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays unused vacation days at SueldoDiario. When the item is marked Capturado the count is
    ''' Cap1; otherwise it is DVAC.Total, which is then written into Cap1. The Total goes to PGR1
    ''' and is all Gravado. Example: not captured, DVAC.Total = 4 and SueldoDiario = 400, giving
    ''' Total 1600 and Cap1 = 4.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both captured branches copy Cap1 into DVAC.Cap1, even when it is zero. Since
                ' p_20_VACACIONES_ can also write DVAC.Cap1, the later of the two calls decides
                ' its value.
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Unlike p_20_VACACIONES_, there is no positive check here. A zero or negative
                    ' DVAC.Total is used as is and copied into Cap1.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If


                ' PGR1 receives whichever Total the branches produced, including 0 for a captured
                ' item with Cap1 = 0.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

End Class
