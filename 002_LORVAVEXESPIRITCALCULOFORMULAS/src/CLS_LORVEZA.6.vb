' Computes the worker's amount for concept 52 for one pay period and writes it, together with a
' zeroed 52A, into the concept collection. A captured amount in Cap1, Cap2 or Cap3 takes
' precedence. Otherwise the amount is the sum of five rate terms from the latest dbPORCIMSS row
' dated on or before the period start, applied to an integrated salary over a day count. When
' MovimientoEnPeriodoActual reports a movement in the period, the days are split between the
' previous and the current integrated salary; otherwise the day count depends on whether the last
' R or A movement falls inside the period. A final check zeroes 52 and 52A for a worker whose
' daily wage does not exceed the GetSalarioMinimo_ figure.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_ENUMERACIONES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms


Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Reads DVIG, DAUS, DINC and the capture fields of 52 from mCONCEPTOS and writes 52 and 52A
    ''' back into it, so those inputs must already be filled in for the period. There is no Return
    ''' statement, so the Object result is Nothing; the outcome lives in the Total fields.
    ''' </summary>
    Public Overridable Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' The rate variables start at zero. If dbPORCIMSS has no row on or before the period
            ' start, every term below is multiplied by zero and 52 ends as zero.
            Dim cpt, pdt, crpt, ivt, cvt, salario_min As Double

            ' afv and agv are Integer, so the salary caps built from them below are whole
            ' multiples of the minimum wage.
            Dim rCpt(), rU, rA, rPorc As DataRow, afv, agv As Integer

            Dim tConceptoTrabajador As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoCalculo As CLS_PERIODO = mPERIODO
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

            ' Two minimum-wage figures are used here. salario_min from the global parameters
            ' scales the terms of every formula, while salario from GetSalarioMinimo_ is used only
            ' in the exemption check at the end.
            salario_min = gPARAMS02.SalarioMinimoDf

            Dim salario As Double
            salario = GetSalarioMinimo_(trabajador, mPERIODO)


            ' rU and rA are consulted only in the branch with no movement in the current period. A
            ' non-null rU takes precedence, and rA is then never examined.
            rU = trabajador.GetUltimoMovimiento(mPERIODO.FechaFinal, "R")
            rA = trabajador.GetUltimoMovimiento(mPERIODO.FechaFinal, "A")

            'INCAPACIDADES 
            If tConceptoTrabajador.Item("52").Capturado = True Then
                ' A captured amount overrides the formula: the first non-zero of Cap1, Cap2 and
                ' Cap3 becomes the total. For example, Cap1 = 0, Cap2 = 120 and Cap3 = 80 gives
                ' 120, and all zeros give 0. 52A is not set here, although the exemption check at
                ' the end can still zero both.
                If tConceptoTrabajador.Item("52").Cap1 <> 0 Then
                    tConceptoTrabajador.Item("52").Total = tConceptoTrabajador.Item("52").Cap1
                ElseIf tConceptoTrabajador.Item("52").Cap2 <> 0 Then
                    tConceptoTrabajador.Item("52").Total = tConceptoTrabajador.Item("52").Cap2
                ElseIf tConceptoTrabajador.Item("52").Cap3 <> 0 Then
                    tConceptoTrabajador.Item("52").Total = tConceptoTrabajador.Item("52").Cap3
                Else
                    tConceptoTrabajador.Item("52").Total = 0
                End If

            ElseIf tConceptoTrabajador.Item("DVIG").Total = 0 Then
                ' With no DVIG days there is nothing to charge, so the total is reset to zero
                ' rather than left from an earlier calculation.
                tConceptoTrabajador.Item("52").Total = 0
                'ACTUALIZAR SUELDO
            Else

                ' A movement inside the period splits it into two segments: DVIG minus
                ' DiasMovimiento days at SalarioIntegradoAnterior, then DiasMovimiento days at
                ' SueldoIntegrado. For example, DVIG = 15 and DiasMovimiento = 5 give 10 days at
                ' the old salary and 5 at the new one.
                If trabajador.MovimientoEnPeriodoActual(trabajador, mPeriodoCalculo.FechaInicial, mPeriodoCalculo.FechaFinal) = True Then
                    Dim d_tr_ant, d_cal_ant, d_trab_tot, prima_vac_dias As Double
                    Dim dias_calc, dias_aus, dias_inc As Integer
                    Dim dh, di, dj, dk, dl As Double
                    Dim dm As Double
                    Dim dh2, di2, dj2, dk2, dl2, df2 As Double

                    ' The old-salary days are what remains of DVIG after the DiasMovimiento days
                    ' that belong to the new salary; d_cal_ant keeps DiasMovimiento for the second
                    ' segment.
                    d_tr_ant = tConceptoTrabajador.Item("DVIG").Total - trabajador.DiasMovimiento
                    d_cal_ant = trabajador.DiasMovimiento
                    prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                    d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                    Dim salario_imss_ant As Double = trabajador.SalarioIntegradoAnterior
                    ' The rate row is the latest one whose FECHA is not after the period
                    ' start, so an old period uses the rates in force then.
                    rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' If no row matches, the rates keep their earlier values, which are still zero
                    ' on this first lookup.
                    If rCpt.Length > 0 Then
                        rPorc = rCpt(0)
                        cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                        pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                        crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                        ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                        cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                        ' Column cvst feeds afv, the cap multiple paired with cvt, and column ivst
                        ' feeds agv, the cap multiple paired with ivt; keep that pairing when
                        ' editing the caps below.
                        afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                        agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                    End If

                    ' dias_calc is Integer, so the Double day count is rounded when it is assigned
                    ' here.
                    dias_calc = d_tr_ant
                    ' Absence days from DAUS are added only to the day count of dh, di and dj, and
                    ' only in this first segment.
                    dias_aus = tConceptoTrabajador.Item("DAUS").Total

                    dias_inc = tConceptoTrabajador.Item("DINC").Total


                    ' dh applies cpt only to the part of the salary above three minimum wages,
                    ' over the worked days plus absence days. For example, salary 500, minimum
                    ' 100, cpt 1, 10 days and 2 absences give (500 - 300) * 0.01 * 12 = 24. A
                    ' salary at or below three minimums yields a negative product, which is
                    ' clamped to zero.
                    dh = (salario_imss_ant - (salario_min * 3)) * (cpt / 100) * (dias_calc + dias_aus)
                    If dh < 0 Then dh = 0

                    ' di and dj apply pdt and crpt to the whole previous integrated salary over
                    ' the same days plus absences, with no cap.
                    di = salario_imss_ant * (pdt / 100) * (dias_calc + dias_aus)
                    dj = salario_imss_ant * (crpt / 100) * (dias_calc + dias_aus)

                    ' The base for ivt is capped at agv minimum wages. With minimum 100 and agv 25
                    ' the cap is 2500, so a salary of 3000 is charged on 2500 and one of 2000 on
                    ' itself. Unlike dh, di and dj, the terms dk and dl use dias_calc alone,
                    ' without absence days.
                    If trabajador.SalarioIntegradoAnterior >= (agv * salario_min) Then
                        dk = (salario_min * agv) * (ivt / 100) * dias_calc
                    Else
                        dk = (trabajador.SalarioIntegradoAnterior * (ivt / 100)) * dias_calc
                    End If


                    ' dl follows the same capping rule as dk, with afv as the multiple and cvt as
                    ' the rate.
                    If trabajador.SalarioIntegradoAnterior >= (afv * salario_min) Then
                        dl = (salario_min * afv) * (cvt / 100) * dias_calc
                    Else
                        dl = (trabajador.SalarioIntegradoAnterior * (cvt / 100)) * dias_calc
                    End If


                    If dh < 0 Then dh = 0

                    ' dm is the first segment's total at the previous salary; it is added to the
                    ' second segment's total when 52 is assigned below.
                    dm = dh + di + dj + dk + dl

                    'ACTUALIZAR SUELDO
                    prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                    d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                    ' The second segment uses the current SueldoIntegrado, both as the base and in
                    ' the cap comparisons.
                    Dim salario_imss_act As Double = trabajador.SueldoIntegrado

                    ' This lookup uses the same filter and the same period start as the first one,
                    ' so it returns the same row and leaves the rates unchanged.
                    rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If rCpt.Length > 0 Then
                        rPorc = rCpt(0)
                        cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                        pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                        crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                        ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                        cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                        afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                        agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                    End If

                    ' The second segment runs from the movement onward, for DiasMovimiento
                    ' days, at the current salary. Absences are already counted in the first
                    ' segment.
                    dias_calc = d_cal_ant
                    dias_inc = tConceptoTrabajador.Item("DINC").Total

                    ' These are the same five terms as the first segment, computed with the
                    ' current salary over DiasMovimiento days. For example, salary 600, minimum
                    ' 100, cpt 1 and 5 days give (600 - 300) * 0.01 * 5 = 15.
                    dh2 = (salario_imss_act - (salario_min * 3)) * (cpt / 100) * dias_calc
                    If dh2 < 0 Then dh2 = 0

                    di2 = salario_imss_act * (pdt / 100) * dias_calc
                    dj2 = salario_imss_act * (crpt / 100) * dias_calc

                    ' The cap comparisons here use SueldoIntegrado. A movement that raises the
                    ' salary above agv or afv minimum wages therefore switches only the second
                    ' segment to the capped base.
                    If trabajador.SueldoIntegrado >= (agv * salario_min) Then
                        dk2 = (salario_min * agv) * (ivt / 100) * dias_calc
                    Else
                        dk2 = (trabajador.SueldoIntegrado * (ivt / 100)) * dias_calc
                    End If


                    If trabajador.SueldoIntegrado >= (afv * salario_min) Then
                        dl2 = (salario_min * afv) * (cvt / 100) * dias_calc
                    Else
                        dl2 = (trabajador.SueldoIntegrado * (cvt / 100)) * dias_calc
                    End If


                    If dh2 < 0 Then dh2 = 0

                    df2 = dh2 + di2 + dj2 + dk2 + dl2
                    ' 52A is cleared and 52 receives the sum of both segments; the exemption check
                    ' at the end can still reset both.
                    tConceptoTrabajador.Item("52A").Total = 0
                    tConceptoTrabajador.Item("52").Total = dm + df2

                Else

                    ' With no movement reported in the period, the day count depends on the last R
                    ' movement if there is one; rA is looked at only when rU is Nothing.
                    If (Not rU Is Nothing) Then
                        Dim restar As Boolean
                        ' Both bounds are inclusive, so a movement dated exactly on FechaInicial
                        ' or FechaFinal counts as inside the period. VB's And evaluates both
                        ' comparisons.
                        restar = rU.Item("fecha_movimiento") <= mPeriodoCalculo.FechaFinal And rU.Item("fecha_movimiento") >= mPeriodoCalculo.FechaInicial
                        If restar Then
                            Dim d_trab_tot, prima_vac_dias As Double
                            Dim d_tr_ant, dias_aus, dias_inc As Integer
                            Dim dh2, di2, dj2, dk2, dl2 As Double

                            prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                            d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                            ' Only the current SueldoIntegrado is used on this path; there is no
                            ' old-salary segment.
                            Dim salario_imss_act As Double = trabajador.SueldoIntegrado

                            rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            If rCpt.Length > 0 Then
                                rPorc = rCpt(0)
                                cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                                pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                                crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                                ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                                cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                                afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                                agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                            End If


                            ' Days are counted from FechaIngreso to the period end, inclusive of
                            ' both ends. A hire on the 10th with the period ending on the 15th
                            ' gives 5 + 1 = 6 days.
                            d_tr_ant = DateDiff(DateInterval.Day, trabajador.FechaIngreso, mPeriodoCalculo.FechaFinal) + 1
                            dias_aus = tConceptoTrabajador.Item("DAUS").Total
                            dias_inc = tConceptoTrabajador.Item("DINC").Total

                            ' Incapacity days come off the day count for dh2, di2 and dj2, while
                            ' dk2 and dl2 below subtract both absences and incapacities. For
                            ' example, 6 days with 1 absence and 1 incapacity give 5 days for the
                            ' first three terms and 4 for the last two.
                            dh2 = (salario_imss_act - (salario_min * 3)) * (cpt / 100) * (d_tr_ant - dias_inc)
                            If dh2 < 0 Then dh2 = 0

                            di2 = salario_imss_act * (pdt / 100) * (d_tr_ant - dias_inc)
                            dj2 = salario_imss_act * (crpt / 100) * (d_tr_ant - dias_inc)

                            ' The base for ivt and cvt is the smaller of SueldoIntegrado and agv
                            ' or afv minimum wages, as in the split branch.
                            If trabajador.SueldoIntegrado >= (agv * salario_min) Then
                                dk2 = (salario_min * agv) * (ivt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dk2 = (trabajador.SueldoIntegrado * (ivt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If trabajador.SueldoIntegrado >= (afv * salario_min) Then
                                dl2 = (salario_min * afv) * (cvt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dl2 = (trabajador.SueldoIntegrado * (cvt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If dh2 < 0 Then dh2 = 0

                            ' 52 is the plain sum of the five terms, and 52A is zeroed on every
                            ' computed path.
                            tConceptoTrabajador.Item("52").Total = dh2 + di2 + dj2 + dk2 + dl2
                            tConceptoTrabajador.Item("52A").Total = 0
                        Else

                            ' rU exists but is dated outside the period, so the whole period is
                            ' charged at the current salary.
                            Dim d_trab_tot, prima_vac_dias As Double
                            Dim d_tr_ant, dias_aus, dias_inc As Integer
                            Dim dh2, di2, dj2, dk2, dl2 As Double


                            prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                            d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                            Dim salario_imss_act As Double = trabajador.SueldoIntegrado

                            rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            If rCpt.Length > 0 Then
                                rPorc = rCpt(0)
                                cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                                pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                                crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                                ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                                cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                                afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                                agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                            End If


                            ' The full period length from mPERIODO.Dias replaces the hire-date
                            ' count. A 15-day period with 2 incapacity days and 1 absence gives 13
                            ' days for dh2, di2 and dj2, and 12 for dk2 and dl2.
                            d_tr_ant = mPERIODO.Dias
                            dias_aus = tConceptoTrabajador.Item("DAUS").Total

                            dias_inc = tConceptoTrabajador.Item("DINC").Total


                            dh2 = (salario_imss_act - (salario_min * 3)) * (cpt / 100) * (d_tr_ant - dias_inc)
                            If dh2 < 0 Then dh2 = 0

                            di2 = salario_imss_act * (pdt / 100) * (d_tr_ant - dias_inc)
                            dj2 = salario_imss_act * (crpt / 100) * (d_tr_ant - dias_inc)

                            ' The caps follow the same rule as the other branches: the base is the
                            ' smaller of SueldoIntegrado and agv or afv minimum wages.
                            If trabajador.SueldoIntegrado >= (agv * salario_min) Then
                                dk2 = (salario_min * agv) * (ivt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dk2 = (trabajador.SueldoIntegrado * (ivt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If trabajador.SueldoIntegrado >= (afv * salario_min) Then
                                dl2 = (salario_min * afv) * (cvt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dl2 = (trabajador.SueldoIntegrado * (cvt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If dh2 < 0 Then dh2 = 0

                            ' This branch fills 52 and 52A in the same way as the in-period R
                            ' branch.
                            tConceptoTrabajador.Item("52").Total = dh2 + di2 + dj2 + dk2 + dl2
                            tConceptoTrabajador.Item("52A").Total = 0

                        End If

                    ElseIf (Not rA Is Nothing) Then
                        ' Reached only when rU is Nothing; the A movement is tested against the
                        ' same inclusive date window.
                        Dim restar As Boolean
                        restar = rA.Item("fecha_movimiento") <= mPeriodoCalculo.FechaFinal And rA.Item("fecha_movimiento") >= mPeriodoCalculo.FechaInicial
                        If restar Then
                            Dim d_trab_tot, prima_vac_dias As Double
                            Dim d_tr_ant, dias_aus, dias_inc As Integer
                            Dim dh2, di2, dj2, dk2, dl2 As Double

                            prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                            d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                            Dim salario_imss_act As Double = trabajador.SueldoIntegrado

                            rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            If rCpt.Length > 0 Then
                                rPorc = rCpt(0)
                                cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                                pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                                crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                                ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                                cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                                afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                                agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                            End If


                            ' As with an in-period R movement, days are counted inclusively from
                            ' FechaIngreso to the period end, not from the movement date.
                            d_tr_ant = DateDiff(DateInterval.Day, trabajador.FechaIngreso, mPeriodoCalculo.FechaFinal) + 1
                            dias_aus = tConceptoTrabajador.Item("DAUS").Total
                            dias_inc = tConceptoTrabajador.Item("DINC").Total

                            ' Incapacity days come off dh2, di2 and dj2, and both absences and
                            ' incapacities come off dk2 and dl2 below.
                            dh2 = (salario_imss_act - (salario_min * 3)) * (cpt / 100) * (d_tr_ant - dias_inc)
                            If dh2 < 0 Then dh2 = 0

                            di2 = salario_imss_act * (pdt / 100) * (d_tr_ant - dias_inc)
                            dj2 = salario_imss_act * (crpt / 100) * (d_tr_ant - dias_inc)

                            If trabajador.SueldoIntegrado >= (agv * salario_min) Then
                                dk2 = (salario_min * agv) * (ivt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dk2 = (trabajador.SueldoIntegrado * (ivt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If trabajador.SueldoIntegrado >= (afv * salario_min) Then
                                dl2 = (salario_min * afv) * (cvt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dl2 = (trabajador.SueldoIntegrado * (cvt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If dh2 < 0 Then dh2 = 0

                            ' 52 takes the sum of the five terms and 52A is cleared, matching the
                            ' R branches.
                            tConceptoTrabajador.Item("52").Total = dh2 + di2 + dj2 + dk2 + dl2
                            tConceptoTrabajador.Item("52A").Total = 0
                        Else
                            ' An A movement dated outside the period leads to the whole period
                            ' being charged.
                            Dim d_trab_tot, prima_vac_dias As Double
                            Dim d_tr_ant, dias_aus, dias_inc As Integer
                            Dim dh2, di2, dj2, dk2, dl2 As Double


                            prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                            d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                            Dim salario_imss_act As Double = trabajador.SueldoIntegrado

                            rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            If rCpt.Length > 0 Then
                                rPorc = rCpt(0)
                                cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                                pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                                crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                                ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                                cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                                afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                                agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                            End If


                            ' mPERIODO.Dias supplies the day count, as in the other whole-period
                            ' branches.
                            d_tr_ant = mPERIODO.Dias
                            dias_aus = tConceptoTrabajador.Item("DAUS").Total

                            dias_inc = tConceptoTrabajador.Item("DINC").Total


                            dh2 = (salario_imss_act - (salario_min * 3)) * (cpt / 100) * (d_tr_ant - dias_inc)
                            If dh2 < 0 Then dh2 = 0

                            di2 = salario_imss_act * (pdt / 100) * (d_tr_ant - dias_inc)
                            dj2 = salario_imss_act * (crpt / 100) * (d_tr_ant - dias_inc)

                            If trabajador.SueldoIntegrado >= (agv * salario_min) Then
                                dk2 = (salario_min * agv) * (ivt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dk2 = (trabajador.SueldoIntegrado * (ivt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If trabajador.SueldoIntegrado >= (afv * salario_min) Then
                                dl2 = (salario_min * afv) * (cvt / 100) * (d_tr_ant - dias_aus - dias_inc)
                            Else
                                dl2 = (trabajador.SueldoIntegrado * (cvt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                            End If


                            If dh2 < 0 Then dh2 = 0

                            ' 52 takes the sum of the five terms and 52A is cleared, as in the
                            ' other whole-period branches.
                            tConceptoTrabajador.Item("52").Total = dh2 + di2 + dj2 + dk2 + dl2
                            tConceptoTrabajador.Item("52A").Total = 0
                        End If

                    Else
                        ' With no movement in the period and neither an R nor an A movement found,
                        ' the whole period is charged at the current salary.
                        Dim d_trab_tot, prima_vac_dias As Double
                        Dim d_tr_ant, dias_aus, dias_inc As Integer
                        Dim dh2, di2, dj2, dk2, dl2 As Double


                        prima_vac_dias = ((tConceptoTrabajador.Item("DVAC").Total * tConceptoTrabajador.Item("21").Total) + tConceptoTrabajador.Item("30").Total) / 365
                        d_trab_tot = (tConceptoTrabajador.Item("10").Total + tConceptoTrabajador.Item("19").Total + tConceptoTrabajador.Item("18").Total + tConceptoTrabajador.Item("17").Total + tConceptoTrabajador.Item("45").Total) / trabajador.DiasTrabajados
                        Dim salario_imss_act As Double = trabajador.SueldoIntegrado

                        rCpt = dbPORCIMSS.Select("FECHA<=#" & mPeriodoCalculo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If rCpt.Length > 0 Then
                            rPorc = rCpt(0)
                            cpt = IIf(IsDBNull(rPorc.Item("cpt")) = False, rPorc.Item("cpt"), 0)
                            pdt = IIf(IsDBNull(rPorc.Item("pdt")) = False, rPorc.Item("pdt"), 0)
                            crpt = IIf(IsDBNull(rPorc.Item("crpt")) = False, rPorc.Item("crpt"), 0)
                            ivt = IIf(IsDBNull(rPorc.Item("ivt")) = False, rPorc.Item("ivt"), 0)
                            cvt = IIf(IsDBNull(rPorc.Item("cvt")) = False, rPorc.Item("cvt"), 0)
                            afv = IIf(IsDBNull(rPorc.Item("cvst")) = False, rPorc.Item("cvst"), 0)
                            agv = IIf(IsDBNull(rPorc.Item("ivst")) = False, rPorc.Item("ivst"), 0)
                        End If


                        ' The day rules match the other whole-period branches: incapacities come
                        ' off all five terms, and absences come off only dk2 and dl2.
                        d_tr_ant = mPERIODO.Dias
                        dias_aus = tConceptoTrabajador.Item("DAUS").Total

                        dias_inc = tConceptoTrabajador.Item("DINC").Total


                        dh2 = (salario_imss_act - (salario_min * 3)) * (cpt / 100) * (d_tr_ant - dias_inc)
                        If dh2 < 0 Then dh2 = 0

                        di2 = salario_imss_act * (pdt / 100) * (d_tr_ant - dias_inc)
                        dj2 = salario_imss_act * (crpt / 100) * (d_tr_ant - dias_inc)

                        If trabajador.SueldoIntegrado >= (agv * salario_min) Then
                            dk2 = (salario_min * agv) * (ivt / 100) * (d_tr_ant - dias_aus - dias_inc)
                        Else
                            dk2 = (trabajador.SueldoIntegrado * (ivt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                        End If


                        If trabajador.SueldoIntegrado >= (afv * salario_min) Then
                            dl2 = (salario_min * afv) * (cvt / 100) * (d_tr_ant - dias_aus - dias_inc)
                        Else
                            dl2 = (trabajador.SueldoIntegrado * (cvt / 100)) * (d_tr_ant - dias_aus - dias_inc)
                        End If


                        If dh2 < 0 Then dh2 = 0

                        ' This is the last computed path; like the others, it leaves 52A at zero.
                        tConceptoTrabajador.Item("52").Total = dh2 + di2 + dj2 + dk2 + dl2
                        tConceptoTrabajador.Item("52A").Total = 0

                    End If

                End If

            End If
            ' This check runs after every path, including a captured amount. Any worker whose
            ' SueldoDiario does not exceed the GetSalarioMinimo_ figure ends with 52 and 52A at
            ' zero, and a daily wage exactly equal to it counts as exempt because the test is <=.
            If trabajador.SueldoDiario <= salario Then
                tConceptoTrabajador.Item("52").Total = 0
                tConceptoTrabajador.Item("52A").Total = 0
            End If


        Catch ex As Exception
            ' Any exception is shown in a message box prefixed with the method name and is not
            ' rethrown. Totals assigned before the failure keep the values already written, so the
            ' collection may be only partly updated.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

End Class
