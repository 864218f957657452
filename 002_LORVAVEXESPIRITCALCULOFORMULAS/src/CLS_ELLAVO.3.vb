' Computes a run of payroll concepts for one worker and period; each concept is an entry of the
' passed collection, keyed by code, and each method writes that entry's Total, Exento and Gravado.
' Inputs are the entry's captured values (Cap1 to Cap3, Capturado), the worker's SueldoDiario and,
' for exempt limits, the minimum wage from GetSalarioMinimo_. Shared entries such as PGR1 and EXEN
' are increased with +=, so running a method twice on the same collection adds its amount twice.
' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads the 20 and 20A totals, so p_20_VACACIONES_ and
' p_20A_VAC_NO_DISF_ must run before it. Every method catches its own exceptions and shows them in
' a message box, so a failing step can leave its entries half updated while the caller carries on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes Cap1 as the amount itself and treats all of it as taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            d.Item("16B").Total = d.Item("16B").Cap1
            ' PGR1 is a running sum across concepts; 16B adds its whole Total here.
            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("16B").Total

            ' Exento is fixed at zero, so Gravado always equals Total for this concept.
            d.Item("16B").Exento = 0
            d.Item("16B").Gravado = d.Item("16B").Total - d.Item("16B").Exento


        Catch f As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & f.Message)
        End Try

    End Function



    ''' <summary>
    ''' Total is Cap1 multiplied by twice the daily salary, plus Cap2 as an extra amount; half of
    ''' Total is exempt, up to 5 or 10 minimum wages depending on Cap1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            ' The minimum wage is read before any entry is touched and only feeds the exempt caps
            ' below.
            Dim mSALMINX As Double = GetSalarioMinimo_(mTRAB, mPERIODOX)


            ' Example: Cap1 = 1, SueldoDiario = 300, Cap2 = 0 gives Total = 1 × 300 × 2 + 0 = 600.
            d.Item("17").Total = d.Item("17").Cap1 * mTRAB.SueldoDiario * 2 + d.Item("17").Cap2
            ' PGR1 receives the full Total here, before the exempt share is known, unlike 19 and
            ' 21, which add only the part above their exempt limit.
            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("17").Total
            d.Item("17").Exento = 0

            ' Cap1 below 2 selects the 5-minimum-wage cap, otherwise the 10-minimum-wage cap.
            ' Continuing the example with a minimum wage of 200: half of 600 is 300, below the
            ' 1000 cap, so Exento = 300 and Gravado = 300.
            If d.Item("17").Cap1 < 2 Then
                If (d.Item("17").Total / 2) > (mSALMINX * 5) Then
                    d.Item("17").Exento = (mSALMINX * 5)
                Else
                    d.Item("17").Exento = (d.Item("17").Total / 2)
                End If
            Else
                If (d.Item("17").Total / 2) > (mSALMINX * 10) Then
                    d.Item("17").Exento = (mSALMINX * 10)
                Else
                    d.Item("17").Exento = (d.Item("17").Total / 2)
                End If
            End If
            ' EX17 mirrors the exempt amount so it can be read as its own entry; EXEN is not
            ' increased here.
            d.Item("EX17").Total = d.Item("17").Exento
            d.Item("17").Gravado = d.Item("17").Total - d.Item("17").Exento

        Catch f As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & f.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same rule as p_17_FESTIVOTRABAJADO_, applied to entries 18 and EX18: double-pay Total plus
    ''' Cap2, half exempt up to 5 or 10 minimum wages.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            Dim mSALMINX As Double = GetSalarioMinimo_(mTRAB, mPERIODOX)


            d.Item("18").Total = d.Item("18").Cap1 * mTRAB.SueldoDiario * 2 + d.Item("18").Cap2
            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("18").Total
            d.Item("18").Exento = 0

            ' Example: Cap1 = 3, SueldoDiario = 500, Cap2 = 0 gives Total 3000; half is 1500, and
            ' with a minimum wage of 100 the 10× cap is 1000, so Exento = 1000 and Gravado = 2000.
            If d.Item("18").Cap1 < 2 Then
                If (d.Item("18").Total / 2) > (mSALMINX * 5) Then
                    d.Item("18").Exento = (mSALMINX * 5)
                Else
                    d.Item("18").Exento = (d.Item("18").Total / 2)
                End If
            Else
                If (d.Item("18").Total / 2) > (mSALMINX * 10) Then
                    d.Item("18").Exento = (mSALMINX * 10)
                Else
                    d.Item("18").Exento = (d.Item("18").Total / 2)
                End If
            End If
            d.Item("EX18").Total = d.Item("18").Exento
            d.Item("18").Gravado = d.Item("18").Total - d.Item("18").Exento


        Catch f As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & f.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes entry 19 from whichever capture is present, checked in the order Cap3, then Cap2,
    ''' then Cap1. The exempt limit is one minimum wage per unit of the capture used, and only the
    ''' excess over that limit goes into PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mSALMIN As Double

        Try
            mTRAB = mTRABAJADOR
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When Capturado is True but all three captures are zero, no branch runs and only the
            ' EXEN addition at the end takes place.
            If d.Item("19").Cap1 <> 0 Or d.Item("19").Cap2 <> 0 Or d.Item("19").Cap3 <> 0 Or d.Item("19").Capturado = True Then
                ' With Cap3 set, Cap3 acts as the rate instead of gPARAMS02.PrimaDominical, and
                ' Cap2 is the count; if Cap2 is zero the Total is zero.
                If d.Item("19").Cap3 <> 0 Then
                    d.Item("19").Total = d.Item("19").Cap2 * mTRAB.SueldoDiario * d.Item("19").Cap3
                    mSALMIN = GetSalarioMinimo_(mTRAB, mPERIODOX)
                    ' Example: Cap2 = 2, SueldoDiario = 400, Cap3 = 0.25 gives Total 200; with a
                    ' minimum wage of 150 the limit is 300, so all 200 is exempt and nothing
                    ' reaches PGR1.
                    If d.Item("19").Total > (mSALMIN * d.Item("19").Cap2) Then
                        d.Item("EX19").Total = (mSALMIN * d.Item("19").Cap2)
                        d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("19").Total - (mSALMIN * d.Item("19").Cap2))
                        d.Item("19").Exento = (mSALMIN * d.Item("19").Cap2)
                        d.Item("19").Gravado = d.Item("19").Total - d.Item("19").Exento
                    Else
                        d.Item("EX19").Total = d.Item("19").Total
                        d.Item("19").Exento = d.Item("19").Total
                        d.Item("19").Gravado = d.Item("19").Total - d.Item("19").Exento
                    End If

                ElseIf d.Item("19").Cap2 <> 0 Then
                    ' Cap2 without Cap3 uses the global rate gPARAMS02.PrimaDominical and applies
                    ' the same per-unit exempt limit.
                    d.Item("19").Total = d.Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    mSALMIN = GetSalarioMinimo_(mTRAB, mPERIODOX)
                    If d.Item("19").Total > (mSALMIN * d.Item("19").Cap2) Then
                        d.Item("EX19").Total = (mSALMIN * d.Item("19").Cap2)
                        d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("19").Total - (mSALMIN * d.Item("19").Cap2))
                        d.Item("19").Exento = (mSALMIN * d.Item("19").Cap2)
                        d.Item("19").Gravado = d.Item("19").Total - d.Item("19").Exento
                    Else
                        d.Item("EX19").Total = d.Item("19").Total
                        d.Item("19").Exento = d.Item("19").Total
                        d.Item("19").Gravado = d.Item("19").Total - d.Item("19").Exento
                    End If

                ElseIf d.Item("19").Cap1 <> 0 Then
                    ' A code is excluded only when it is a whole entry of the configured list;
                    ' an empty code is never excluded.
                    If mTRAB.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then Exit Function 'Si no paga
                    ' Same whole-entry list test as above, against the department list; spaces in
                    ' the list are removed before matching, so "A, B" is searched as ",A,B,".
                    If mTRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function 'Si no paga
                    If mTRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function 'Si no paga
                    If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then Exit Function 'Si no paga

                    ' Cap1 without Cap2 or Cap3 is the only path subject to the exclusion checks;
                    ' it uses the global rate with Cap1 as the count.
                    d.Item("19").Total = d.Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    mSALMIN = GetSalarioMinimo_(mTRAB, mPERIODOX)
                    If d.Item("19").Total > (mSALMIN * d.Item("19").Cap1) Then
                        d.Item("EX19").Total = (mSALMIN * d.Item("19").Cap1)
                        d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("19").Total - (mSALMIN * d.Item("19").Cap1))
                        d.Item("19").Exento = (mSALMIN * d.Item("19").Cap1)
                        d.Item("19").Gravado = d.Item("19").Total - d.Item("19").Exento
                    Else
                        d.Item("EX19").Total = d.Item("19").Total
                        d.Item("19").Exento = d.Item("19").Total
                        d.Item("19").Gravado = d.Item("19").Total - d.Item("19").Exento
                    End If
                End If
            End If

            ' Runs after every branch that completes, adding whatever EX19 holds at this point,
            ' including a value not set during this call.
            d.Item("EXEN").Total = d.Item("EXEN").Total + d.Item("EX19").Total


        Catch f As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & f.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay is a number of days times SueldoDiario, fully taxable. The days come from the
    ''' first nonzero of Cap1, Cap2 and Cap3, and otherwise from DVAC.Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If d.Item("20").Cap1 <> 0 Then
                d.Item("20").Total = d.Item("20").Cap1 * mTRAB.SueldoDiario
                ' Only the Cap1 path copies the days into DVAC.Cap1.
                d.Item("DVAC").Cap1 = d.Item("20").Cap1
            ElseIf d.Item("20").Cap2 <> 0 Then
                d.Item("20").Total = d.Item("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf d.Item("20").Cap3 <> 0 Then
                d.Item("20").Total = d.Item("20").Cap3 * mTRABAJADOR.SueldoDiario
            Else
                ' With no capture the days fall back to DVAC.Total and are written back into Cap1,
                ' so p_21_PRIMA_VACACIONAL_PROPORCIONAL_ can sum 20.Cap1 with 20A.Cap1. If
                ' DVAC.Total is zero or less, Total keeps its previous value.
                If d.Item("DVAC").Total > 0 Then
                    d.Item("20").Total = mTRAB.SueldoDiario * d.Item("DVAC").Total
                    d.Item("20").Cap1 = d.Item("DVAC").Total
                End If
            End If

            ' Whatever Total holds is added to PGR1, including a value left from before when no
            ' branch assigned it.
            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("20").Total
            d.Item("20").Exento = 0
            d.Item("20").Gravado = d.Item("20").Total - d.Item("20").Exento


        Catch f As Exception
            MessageBox.Show("p_20_VACACIONES_: " & f.Message)

        End Try

    End Function
    ''' <summary>
    ''' Pays DVAC days or captured Cap1 days at SueldoDiario, fully taxable. A captured entry always
    ''' overwrites DVAC.Cap1, with zero when Cap1 is zero.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If d.Item("20A").Capturado = True Then

                If d.Item("20A").Cap1 <> 0 Then
                    d.Item("20A").Total = d.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    d.Item("DVAC").Cap1 = d.Item("20A").Cap1
                Else
                    d.Item("20A").Total = 0
                    d.Item("DVAC").Cap1 = d.Item("20A").Cap1
                End If

            Else
                ' Without a capture, DVAC.Total supplies the days and is stored in Cap1 so later
                ' methods can read the day count.
                d.Item("20A").Total = mTRABAJADOR.SueldoDiario * d.Item("DVAC").Total
                d.Item("20A").Cap1 = d.Item("DVAC").Total
            End If


            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("20A").Total

            d.Item("20A").Exento = 0

            d.Item("20A").Gravado = d.Item("20A").Total - d.Item("20A").Exento


        Catch f As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & f.Message)

        End Try

    End Function
    ''' <summary>
    ''' A captured 21 is paid as Cap1 days × SueldoDiario × f_pvaca percent and recorded entirely as
    ''' exempt in EX21. This path sets neither Exento nor Gravado and adds nothing to PGR1 or EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mTRAB As CLS_TRABAJADORc


        Try
            mTRAB = mTRABAJADOR
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim w As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If d.Item("21").Capturado Then
                d.Item("21").Total = d.Item("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                d.Item("EX21").Total = d.Item("21").Total
            Else
                ' "P", "A" and "C" select the proportional, anniversary and captured variants; any
                ' other value leaves 21 untouched.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPERIODOX, d, w)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPERIODOX, d, w)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPERIODOX, d, w)
                End If
            End If

        Catch f As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & f.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the premium on this period's vacation pay, then splits it against an exempt cap of
    ''' 15 minimum wages. When the annual collection is given, the cap is reduced by what EX21 has
    ''' already used this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mSALMIN As Double
        Dim mAcumuladoAnual As Double


        Try

            Dim d As CLS_COLLECTION_CONCEPTOS
            Dim w As CLS_COLLECTION_CONCEPTOS


            mTRAB = mTRABAJADOR
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            d = mCONCEPTOS
            w = mCONCEPTOSANUALES
            ' mSALMIN here already holds 15 minimum wages, not one.
            mSALMIN = GetSalarioMinimo_(mTRAB, mPERIODOX) * 15

            ' For a captured entry, Cap1 is days at the f_pvaca percent, Cap2 is a fixed amount,
            ' and Cap3 is a percentage of the 20 plus 20A totals, checked in that order.
            If d.Item("21").Capturado Then
                If d.Item("21").Cap1 <> 0 Then
                    d.Item("21").Total = d.Item("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                ElseIf d.Item("21").Cap2 <> 0 Then
                    d.Item("21").Total = d.Item("21").Cap2
                ElseIf d.Item("21").Cap3 <> 0 Then
                    d.Item("21").Total = (d.Item("20").Total + d.Item("20A").Total) * (d.Item("21").Cap3 / 100)
                Else
                    d.Item("21").Total = 0
                End If
            Else
                ' Example: 20.Total = 3000, 20A.Total = 0, f_pvaca = 25 gives Total 750; Cap1
                ' becomes the combined day count of 20 and 20A.
                d.Item("21").Total = (d.Item("20").Total + d.Item("20A").Total) * (mTRAB.f_pvaca / 100)
                d.Item("21").Cap1 = d.Item("20").Cap1 + d.Item("20A").Cap1
            End If

            Dim x As CLS_CONCEPTO
            ' With the annual collection, the remaining exempt room is the cap minus
            ' EX21.AcumuladoAnual, except in the first period of the year, where the full cap
            ' applies.
            If Not w Is Nothing Then

                x = w.Item("EX21")
                If mPERIODOX.IsAnioInicio Then
                    mAcumuladoAnual = mSALMIN
                Else
                    mAcumuladoAnual = mSALMIN - x.AcumuladoAnual
                End If

                ' Flooring at zero keeps a year that has already used up the cap from producing a
                ' negative exemption.
                If mAcumuladoAnual < 0 Then
                    mAcumuladoAnual = 0
                End If

                ' Example: cap 3000, accumulated 2500, room 500, Total 1200: the else branch sets
                ' Exento 500 and Gravado 700 and adds 700 to PGR1. If the room equals Total, the
                ' else branch still gives a full exemption.
                If mAcumuladoAnual > d.Item("21").Total Then
                    d.Item("EX21").Total = d.Item("21").Total
                    d.Item("21").Exento = d.Item("21").Total
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                Else
                    d.Item("EX21").Total = mAcumuladoAnual
                    d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("21").Total - mAcumuladoAnual)
                    d.Item("21").Exento = mAcumuladoAnual
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                End If

            Else
                ' Without annual data the full 15-minimum-wage cap applies to this period alone. A
                ' zero or negative Total falls to the else branch and is recorded entirely as
                ' exempt.
                If mSALMIN < d.Item("21").Total And d.Item("21").Total > 0 Then
                    d.Item("EX21").Total = mSALMIN
                    d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("21").Total - mSALMIN)
                    d.Item("21").Exento = mSALMIN
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                Else
                    d.Item("EX21").Total = d.Item("21").Total
                    d.Item("21").Exento = d.Item("21").Total
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                End If

            End If

            d.Item("EXEN").Total = d.Item("EXEN").Total + d.Item("EX21").Total

        Catch f As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & f.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the period that contains the worker's hiring anniversary: f_vaca
    ''' days × SueldoDiario × f_pvaca percent. It then applies the same annual 15-minimum-wage
    ''' exempt split as the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mSALMIN As Double
        Dim mFECHA As Date
        Dim mDiasAniversario As Integer = 0
        Dim mMesesAniversario As Integer = 0
        Dim aa As Double
        Dim mAcumuladoAnual As Double

        Try
            Dim d As CLS_COLLECTION_CONCEPTOS
            Dim w As CLS_COLLECTION_CONCEPTOS


            mTRAB = mTRABAJADOR
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            d = mCONCEPTOS
            w = mCONCEPTOSANUALES
            mSALMIN = GetSalarioMinimo_(mTRAB, mPERIODOX) * 15
            ' A FechaIngreso equal to Date.MinValue counts as unset, and FechaAlta is used
            ' instead.
            mFECHA = IIf(mTRAB.FechaIngreso = Date.MinValue, mTRAB.FechaAlta, mTRAB.FechaIngreso)
            ' f_vaca supplies the days and f_pvaca is used as a percentage (divided by 100),
            ' whatever the variable names suggest.
            mDiasAniversario = mTRAB.f_vaca
            mMesesAniversario = mTRAB.f_pvaca

            'CalculaAniversarioActual
            Dim mANIV As Date = mFECHA.AddYears(mPERIODOX.FechaInicial.Year - mFECHA.Year)
            ' If this year's anniversary has already passed by FechaInicial, the anniversary in
            ' FechaFinal's year is used. This only changes the result for a period that crosses
            ' into a new year, such as one running from late December to an anniversary in early
            ' January.
            If mANIV < mPERIODOX.FechaInicial Then mANIV = mFECHA.AddYears(mPERIODOX.FechaFinal.Year - mFECHA.Year)
            ' The worker must be hired before the period starts and the anniversary must fall
            ' within FechaInicial to FechaFinal inclusive; otherwise 21 is not recalculated.
            If mFECHA < mPERIODOX.FechaInicial And mPERIODOX.FechaInicial <= mANIV And mPERIODOX.FechaFinal >= mANIV Then
                aa = DateDiff(DateInterval.Day, mFECHA, mPERIODOX.FechaInicial.AddMonths(-2)) / 365
                aa = Decimal.Truncate(aa)
                aa = aa + 1
                d.Item("21").Total = mDiasAniversario * mTRAB.SueldoDiario * (mMesesAniversario / 100)
                d.Item("21").Cap1 = mDiasAniversario

                Dim x As CLS_CONCEPTO
                ' Same cap logic as the proportional variant: the room is the 15-minimum-wage cap
                ' minus the year's EX21 accumulation, floored at zero, and only the excess over
                ' the room reaches PGR1.
                If Not w Is Nothing Then

                    x = w.Item("EX21")
                    If mPERIODOX.IsAnioInicio Then
                        mAcumuladoAnual = mSALMIN
                    Else
                        mAcumuladoAnual = mSALMIN - x.AcumuladoAnual
                    End If

                    If mAcumuladoAnual < 0 Then
                        mAcumuladoAnual = 0
                    End If

                    If mAcumuladoAnual > d.Item("21").Total Then
                        d.Item("EX21").Total = d.Item("21").Total
                        d.Item("21").Exento = d.Item("21").Total
                        d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                    Else
                        d.Item("EX21").Total = mAcumuladoAnual
                        d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("21").Total - mAcumuladoAnual)
                        d.Item("21").Exento = mAcumuladoAnual
                        d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                    End If

                Else
                    If mSALMIN < d.Item("21").Total And d.Item("21").Total > 0 Then
                        d.Item("EX21").Total = mSALMIN
                        d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("21").Total - mSALMIN)
                        d.Item("21").Exento = mSALMIN
                        d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                    Else
                        d.Item("EX21").Total = d.Item("21").Total
                        d.Item("21").Exento = d.Item("21").Total
                        d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                    End If

                End If

            End If
            ' Runs even when the period holds no anniversary, adding whatever EX21 already
            ' contains.
            d.Item("EXEN").Total = d.Item("EXEN").Total + d.Item("EX21").Total


        Catch f As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & f.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses only captured values and leaves Total as it was when nothing is captured. It then
    ''' applies the same annual 15-minimum-wage exempt split as the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mSALMIN As Double
        Dim mAcumuladoAnual As Double

        Try

            Dim d As CLS_COLLECTION_CONCEPTOS
            Dim w As CLS_COLLECTION_CONCEPTOS


            mTRAB = mTRABAJADOR
            Dim mPERIODOX As CLS_PERIODO = mPERIODO
            d = mCONCEPTOS
            w = mCONCEPTOSANUALES
            mSALMIN = GetSalarioMinimo_(mTRAB, mPERIODOX) * 15

            If d.Item("21").Capturado = True Then
                ' Cap1 as days needs Cap2 as the percentage; if either is zero, Cap3 is taken as a
                ' fixed amount, and if Cap3 is also zero Total is not changed.
                If d.Item("21").Cap1 <> 0 AndAlso d.Item("21").Cap2 <> 0 Then
                    d.Item("21").Total = d.Item("21").Cap1 * mTRAB.SueldoDiario * (d.Item("21").Cap2 / 100)
                ElseIf d.Item("21").Cap3 <> 0 Then
                    d.Item("21").Total = d.Item("21").Cap3
                End If
            End If

            Dim x As CLS_CONCEPTO
            ' Exempt room is computed as in the proportional variant, reset to the full cap on
            ' IsAnioInicio and floored at zero.
            If Not w Is Nothing Then

                x = w.Item("EX21")
                If mPERIODOX.IsAnioInicio Then
                    mAcumuladoAnual = mSALMIN
                Else
                    mAcumuladoAnual = mSALMIN - x.AcumuladoAnual
                End If

                If mAcumuladoAnual < 0 Then
                    mAcumuladoAnual = 0
                End If

                If mAcumuladoAnual > d.Item("21").Total Then
                    d.Item("EX21").Total = d.Item("21").Total
                    d.Item("21").Exento = d.Item("21").Total
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                Else
                    d.Item("EX21").Total = mAcumuladoAnual
                    d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("21").Total - mAcumuladoAnual)
                    d.Item("21").Exento = mAcumuladoAnual
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                End If

            Else
                If mSALMIN < d.Item("21").Total And d.Item("21").Total > 0 Then
                    d.Item("EX21").Total = mSALMIN
                    d.Item("PGR1").Total = d.Item("PGR1").Total + (d.Item("21").Total - mSALMIN)
                    d.Item("21").Exento = mSALMIN
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                Else
                    d.Item("EX21").Total = d.Item("21").Total
                    d.Item("21").Exento = d.Item("21").Total
                    d.Item("21").Gravado = d.Item("21").Total - d.Item("21").Exento
                End If

            End If
            d.Item("EXEN").Total = d.Item("EXEN").Total + d.Item("EX21").Total


        Catch f As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & f.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 as the amount; without a capture the existing Total is kept. In
    ''' both cases it is added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If d.Item("21A").Capturado = True Then
                d.Item("21A").Total = d.Item("21A").Cap1
            End If

            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("21A").Total
            d.Item("21A").Exento = 0
            d.Item("21A").Gravado = d.Item("21A").Total - d.Item("21A").Exento
        Catch f As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & f.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount. If all three are zero, Total
    ''' keeps its earlier value, which is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If d.Item("22").Cap1 <> 0 Then
                d.Item("22").Total = d.Item("22").Cap1
            ElseIf d.Item("22").Cap2 <> 0 Then
                d.Item("22").Total = d.Item("22").Cap2
            ElseIf d.Item("22").Cap3 <> 0 Then
                d.Item("22").Total = d.Item("22").Cap3
            End If

            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("22").Total
            d.Item("22").Exento = 0
            d.Item("22").Gravado = d.Item("22").Total - d.Item("22").Exento


        Catch f As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & f.Message)
        End Try


    End Function
    ''' <summary>
    ''' Cap1 is a fixed amount; Cap2 is prorated from a 30-day basis by DNOM.Total, and Cap1 wins
    ''' when both are set.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim d As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If d.Item("23").Cap1 <> 0 Then
                d.Item("23").Total = d.Item("23").Cap1
            ElseIf d.Item("23").Cap2 <> 0 Then
                ' Example: Cap2 = 3000 and DNOM.Total = 15 give 3000 / 30 × 15 = 1500.
                d.Item("23").Total = d.Item("23").Cap2 / 30 * d.Item("DNOM").Total
            End If


            d.Item("PGR1").Total = d.Item("PGR1").Total + d.Item("23").Total
            d.Item("23").Exento = 0
            ' Exento is fixed at zero, so the whole amount added to PGR1 above is also its
            ' Gravado.
            d.Item("23").Gravado = d.Item("23").Total - d.Item("23").Exento

        Catch f As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & f.Message)
        End Try

    End Function

End Class
