' Payroll formula routines that compute deduction concepts for one worker and period. None of the
' methods returns a value: each one reads the worker, the period and the mCONCEPTOS collection,
' then writes Total, Exento or Gravado back into entries of that same collection. Most methods
' come in pairs, and the R variant runs the same logic on concept keys ending in R. The methods
' read totals that other concepts produce, such as day counters, 42, 45 and 45A, so those concepts
' must be calculated before these run. Each method catches its own exceptions and shows them in a
' message box, and any totals written before the failure keep their new values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 52, the IMSS contribution. It either takes a captured amount or adds up
    ''' five rate components, each found as salary base × table percentage × a day count. When the
    ''' wage is below the floor it exits early with 52 set to zero.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'CALCULA LAS COTIZACIONES AL IMSS
            Dim CON As CLS_COLLECTION_CONCEPTOS
            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc
            Dim MAN As CLS_COLLECTION_CONCEPTOS
            Dim dblsmdf, dblsm As Double
            Dim iditol, IQ3T, IFAM, ICES, ISM, ISMT, DAUS, ICV, idx, idxt, IDIAS As Integer
            Dim dblisdt, dblisf, dblimss As Integer
            Dim dblipdt, dblcpdt, dblictdd, dblcctdd, dblccves, dblictdc, dblcctdc As Double
            Dim dblcpt, dblcpf, dblict, PPD As Double
            Dim arr() As System.Data.DataRow
            Dim drw As System.Data.DataRow
            Dim sb, sbt As Double
            Dim CDFAM, CDESP As Integer
            Dim DifEnDias As Integer

            CON = mCONCEPTOS
            PER = mPERIODO
            TRA = mTRABAJADOR
            MAN = mANUALES


            ' The global minimum wage drives every threshold below: the 1.0452× floor, the 3×
            ' excess base and the CDESP and CDFAM caps.
            dblsm = gPARAMS02.SalarioMinimoDf

            dblsmdf = GetSalarioMinimo_(TRA, PER)


            DAUS = System.DateTime.DaysInMonth(PER.FechaInicial.Year, PER.FechaInicial.Month)


            IDIAS = MAN("DAUS").AcumuladoMensual

            ' Removes the absence-type day concepts DINCAP, DIASM and DIAST from the monthly
            ' accumulated DAUS count.
            IDIAS = IDIAS - (MAN("DINCAP").AcumuladoMensual + MAN("DIASM").AcumuladoMensual + MAN("DIAST").AcumuladoMensual)


            If DifEnDias >= 7 Then
                IDIAS = IDIAS - 7
            Else
                IDIAS = 0
            End If


            idx = CON("DAUS").Total
            ' idx is the period's DAUS minus its absence days, and it can go negative. For
            ' example, DAUS 1 with 3 absence days gives idx = -2.
            idx = idx - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            iditol = IDIAS + idx

            iditol = IIf(iditol < 0, 0, iditol)

            ' idxt is the period's count of days in force: current, vacation, pending, captured,
            ' SEPD and DPXP days.
            idxt = CON("DVIG").Total + CON("DVAC").Total + CON("DPEND").Total + CON("DIASC").Total + CON("SEPD").Total + CON("DPXP").Total

            ' Simplified, ISMT = idxt - DAUS, because idx already subtracted the absences and they
            ' are subtracted again here. dblisf = idxt - absences. Example: idxt 15, DAUS 1,
            ' absences 2 gives idx -1, ISMT 14 and dblisf 13. All five counters are Integer, so
            ' each is the day multiplier of one rate component.
            ISMT = idxt - idx - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            dblisdt = idxt - idx - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            ISM = idxt - idx - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            dblisf = idxt - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            dblimss = idxt - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)

            ' When DAUS minus the absences is greater than or equal to the days in force, every
            ' component's day count is zero and the calculated 52 comes out as 0.
            If (idxt - idx) <= 0 Then
                ISMT = 0 : dblisdt = 0 : ISM = 0 : dblisf = 0 : dblimss = 0
            End If

            ' A captured amount replaces the whole calculation, and the wage floor is not checked
            ' on this path. Cap1 takes precedence over Cap2, and Cap2 over Cap3.
            If CON("52").Capturado Then
                If CON("52").Cap1 <> 0 Then
                    CON("52").Total = CON("52").Cap1
                    ' Only a Cap1 amount is also added into DNOM. Cap2 and Cap3 set 52 alone.
                    CON("DNOM").Total = CON("DNOM").Total + CON("52").Cap1
                ElseIf CON("52").Cap2 <> 0 Then
                    CON("52").Total = CON("52").Cap2
                ElseIf CON("52").Cap3 <> 0 Then
                    CON("52").Total = CON("52").Cap3
                Else
                    CON("52").Total = 0
                End If
            Else

                ' Wage floor. With SalarioMinimoDf = 100, any SueldoIntegrado below 104.52 gives
                ' 52 = 0. The method returns here, so 52A and 52D are left as they were.
                If TRA.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * (1.0452) Then
                    CON("52").Total = 0
                    Exit Function
                End If


                'Calcular la Porcion de prima dominical
                sb = (CON("DVAC").Total * CON("21").Total + CON("30").Total) / 365

                PPD = (CON("10").Total + CON("19").Total + CON("18").Total + CON("17").Total + CON("45").Total) / idxt

                sbt = TRA.SueldoIntegrado

                'PORCENTAJE DE CUOTAS PATRONALES
                arr = dbPORCIMSS.Select("FECHA<=#" & PER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                ' If the table has no row on or before that date, every percentage and both
                ' multipliers stay 0, and each component computed below becomes 0.
                If arr.Length > 0 Then
                    drw = arr(0)
                    dblcpt = IIf(Not IsDBNull(drw("cpt")), drw("cpt"), 0)
                    dblipdt = IIf(Not IsDBNull(drw("pdt")), drw("pdt"), 0)
                    dblcpf = IIf(Not IsDBNull(drw("crpt")), drw("crpt"), 0)
                    dblictdd = IIf(Not IsDBNull(drw("ivt")), drw("ivt"), 0)
                    dblictdc = IIf(Not IsDBNull(drw("cvt")), drw("cvt"), 0)
                    ' Under Option Strict Off these column values are converted implicitly to
                    ' Integer. That conversion rounds to the nearest whole number, with halves
                    ' going to the even one.
                    CDFAM = IIf(Not IsDBNull(drw("cvst")), drw("cvst"), 0)
                    CDESP = IIf(Not IsDBNull(drw("ivst")), drw("ivst"), 0)
                End If

                ICES = CON("DVIG").Total + CON("DVAC").Total + CON("DPEND").Total + CON("DIASC").Total + CON("SEPD").Total + IQ3T + CON("DPXP").Total
                IFAM = CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total
                ICV = CON("DAUS").Total - IFAM

                ICES = IIf(ICES <= 0, 0, ICES)
                IFAM = IIf(IFAM <= 0, 0, IFAM)
                ICV = IIf(ICV <= 0, 0, ICV)

                If ICES < (IFAM + ICV) Then IFAM = 0



                ' This component charges only the part of the wage above three minimum wages. With
                ' sbt 400, dblsm 100, cpt 1.1 and ISMT 14: (400 - 300) × 0.011 × 14 = 15.4. A wage
                ' below 3× gives a negative value, which is clamped to 0.
                dblict = ((sbt - (3 * (dblsm))) * (dblcpt / 100)) * ISMT
                If dblict < 0 Then dblict = 0

                ' This component is proportional to the full integrated wage and uses the same day
                ' count as the excess component.
                dblcpdt = sbt * (dblipdt / 100) * dblisdt


                dblccves = (sbt) * (dblcpf / 100) * ISM


                ' The base is capped at CDESP minimum wages. With CDESP 25 and dblsm 100, a wage
                ' of 3000 is charged as 2500 × rate × dblisf, while a wage of 2000 is charged on
                ' 2000. This component counts days in force net of absences, not net of DAUS.
                If (TRA.SueldoIntegrado >= (CDESP * dblsm)) Then
                    dblcctdd = (dblsm * CDESP * (dblictdd / 100)) * dblisf
                Else
                    dblcctdd = (TRA.SueldoIntegrado * (dblictdd / 100)) * dblisf
                End If

                ' Same cap rule as above, with CDFAM as the multiplier and the cvt percentage.
                If (TRA.SueldoIntegrado >= (CDFAM * dblsm)) Then
                    dblcctdc = (dblsm * CDFAM * (dblictdc / 100)) * dblimss
                Else
                    dblcctdc = (TRA.SueldoIntegrado * (dblictdc / 100)) * dblimss
                End If

                ' The total is the sum of all five components. Each component has already been
                ' multiplied by its own day count, so no further proration is applied.
                CON("52").Total = dblict + dblcpdt + dblccves + dblcctdd + dblcctdc
                ' 52A is zeroed only on the full-calculation path. The captured path and the early
                ' exit leave it unchanged.
                CON("52A").Total = 0

                'EL CONCEPTO SABATINO DESCONTARLO SOLO PARA LA COMPANIA 003, SUCURSAL 043
                If TRA.TipoTrabajador.Trim = "SAB" Then
                    If TRA.ClaveCompania.Trim = "003" And TRA.ClaveSucursal.Trim = "043" Then
                        CON("52D").Total = CON("52").Total * -1
                    End If
                End If
            End If

        Catch ex As Exception
            ' The error is shown and then swallowed. Concepts updated before the failure keep
            ' their values, and the method's result is Nothing.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as d_52_Imss, but every concept key ends in R: day counters, rate inputs,
    ''' 52R, 52AR and DNOMR. This variant has no SAB/52D step.
    ''' </summary>
    Public Function d_52_R_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'CALCULA LAS COTIZACIONES AL IMSS
            Dim CON As CLS_COLLECTION_CONCEPTOS
            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc
            Dim MAN As CLS_COLLECTION_CONCEPTOS
            Dim dblsmdf, dblsm As Double
            Dim iditol, IQ3T, IFAM, ICES, ISM, ISMT, DAUS, ICV, idx, idxt, IDIAS As Integer
            Dim dblisdt, dblisf, dblimss As Integer
            Dim dblipdt, dblcpdt, dblictdd, dblcctdd, dblccves, dblictdc, dblcctdc As Double
            Dim dblcpt, dblcpf, dblict, PPD As Double
            Dim arr() As System.Data.DataRow
            Dim drw As System.Data.DataRow
            Dim sb, sbt As Double
            Dim CDFAM, CDESP As Integer
            Dim DifEnDias As Integer

            CON = mCONCEPTOS
            PER = mPERIODO
            TRA = mTRABAJADOR
            MAN = mANUALES

            dblsm = gPARAMS02.SalarioMinimoDf

            dblsmdf = GetSalarioMinimo_(TRA, PER)


            DAUS = System.DateTime.DaysInMonth(PER.FechaInicial.Year, PER.FechaInicial.Month)


            ' The R day counters feed the same netting steps as in the 52 calculation.
            IDIAS = MAN("DAUSR").AcumuladoMensual

            IDIAS = IDIAS - (MAN("DINCAPR").AcumuladoMensual + MAN("DIASMR").AcumuladoMensual + MAN("DIASTR").AcumuladoMensual)


            If DifEnDias >= 7 Then
                IDIAS = IDIAS - 7
            Else
                IDIAS = 0
            End If


            idx = CON("DAUSR").Total
            idx = idx - (CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total)
            iditol = IDIAS + idx

            iditol = IIf(iditol < 0, 0, iditol)

            idxt = CON("DVIGR").Total + CON("DVACR").Total + CON("DPENDR").Total + CON("DIASCR").Total + CON("SEPDR").Total + CON("DPXPR").Total

            ' The same simplification holds here: ISMT = idxt - DAUSR, and dblisf = idxt - the R
            ' absence days.
            ISMT = idxt - idx - (CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total)
            dblisdt = idxt - idx - (CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total)
            ISM = idxt - idx - (CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total)
            dblisf = idxt - (CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total)
            dblimss = idxt - (CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total)

            If (idxt - idx) <= 0 Then
                ISMT = 0 : dblisdt = 0 : ISM = 0 : dblisf = 0 : dblimss = 0
            End If

            ' The captured amount takes precedence in the order Cap1, Cap2, Cap3. Only Cap1 is
            ' added into DNOMR.
            If CON("52R").Capturado Then
                If CON("52R").Cap1 <> 0 Then
                    CON("52R").Total = CON("52R").Cap1
                    CON("DNOMR").Total = CON("DNOMR").Total + CON("52R").Cap1
                ElseIf CON("52R").Cap2 <> 0 Then
                    CON("52R").Total = CON("52R").Cap2
                ElseIf CON("52R").Cap3 <> 0 Then
                    CON("52R").Total = CON("52R").Cap3
                Else
                    CON("52R").Total = 0
                End If
            Else
                ' dblsm holds the same SalarioMinimoDf value, so the floor matches the 52
                ' calculation.
                If TRA.SueldoIntegrado < dblsm * (1.0452) Then
                    CON("52R").Total = 0
                    Exit Function
                End If


                'Calcular la Porcion de prima dominica
                sb = (CON("DVACR").Total * CON("21R").Total + CON("30R").Total) / 365

                PPD = (CON("10R").Total + CON("19R").Total + CON("18R").Total + CON("17R").Total + CON("45R").Total) / idxt

                sbt = TRA.SueldoIntegrado

                'PORCENTAJE DE CUOTAS PATRONALES
                arr = dbPORCIMSS.Select("FECHA<=#" & PER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If arr.Length > 0 Then
                    drw = arr(0)
                    dblcpt = IIf(Not IsDBNull(drw("cpt")), drw("cpt"), 0)
                    dblipdt = IIf(Not IsDBNull(drw("pdt")), drw("pdt"), 0)
                    dblcpf = IIf(Not IsDBNull(drw("crpt")), drw("crpt"), 0)
                    dblictdd = IIf(Not IsDBNull(drw("ivt")), drw("ivt"), 0)
                    dblictdc = IIf(Not IsDBNull(drw("cvt")), drw("cvt"), 0)
                    CDFAM = IIf(Not IsDBNull(drw("cvst")), drw("cvst"), 0)
                    CDESP = IIf(Not IsDBNull(drw("ivst")), drw("ivst"), 0)
                End If

                ICES = CON("DVIGR").Total + CON("DVACR").Total + CON("DPENDR").Total + CON("DIASCR").Total + CON("SEPDR").Total + IQ3T + CON("DPXPR").Total
                IFAM = CON("DINCAPR").Total + CON("DIASMR").Total + CON("DIASTR").Total
                ICV = CON("DAUSR").Total - IFAM

                ICES = IIf(ICES <= 0, 0, ICES)
                IFAM = IIf(IFAM <= 0, 0, IFAM)
                ICV = IIf(ICV <= 0, 0, ICV)

                If ICES < (IFAM + ICV) Then IFAM = 0



                dblict = ((sbt - (3 * (dblsm))) * (dblcpt / 100)) * ISMT
                If dblict < 0 Then dblict = 0

                dblcpdt = sbt * (dblipdt / 100) * dblisdt

                dblccves = (sbt) * (dblcpf / 100) * ISM

                If (TRA.SueldoIntegrado >= (CDESP * dblsm)) Then
                    dblcctdd = (dblsm * CDESP * (dblictdd / 100)) * dblisf
                Else
                    dblcctdd = (TRA.SueldoIntegrado * (dblictdd / 100)) * dblisf
                End If

                If (TRA.SueldoIntegrado >= (CDFAM * dblsm)) Then
                    dblcctdc = (dblsm * CDFAM * (dblictdc / 100)) * dblimss
                Else
                    dblcctdc = (TRA.SueldoIntegrado * (dblictdc / 100)) * dblimss
                End If

                ' The sum of the five components replaces 52R. 52AR is reset only on this path.
                CON("52R").Total = dblict + dblcpdt + dblccves + dblcctdd + dblcctdc
                CON("52AR").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_R_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 53 from a captured amount, or otherwise derives it from concepts 45 and 45A.
    ''' Those two must already hold their totals for this period.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS


            If CON("53").Capturado Then
                ' A captured amount also overwrites concept 45's total. Any later formula that
                ' reads 45 then sees the captured value, not its own calculation.
                CON("53").Total = CON("53").Cap1 : CON("45").Total = CON("53").Cap1
            Else
                ' Example: 45 = 300 and 45A = 50 give 53 = 350.
                CON("53").Total = CON("45").Total + CON("45A").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53_R_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS

            If CON("53R").Capturado Then
                CON("53R").Total = CON("53R").Cap1 : CON("45R").Total = CON("53R").Cap1
            Else
                ' The R variant copies only 45R. There is no 45AR term.
                CON("53R").Total = CON("45R").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_R_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53AR changes its total only when captured. Its exempt and taxable parts are zeroed
    ''' in every case that reaches those lines.
    ''' </summary>
    Public Function d_53A_R_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS

            ' When 53AR is not captured, its Total is left as it was.
            If CON("53AR").Capturado Then
                CON("53AR").Total = CON("53AR").Cap1
            End If

            CON("53AR").Exento = 0
            CON("53AR").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_R_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' All five conditions must hold for the captured 53B amount to apply: captured, period
    ''' category starting with Q, company 003 and branch 043, IsMesInicio, and a CategoriaFactor
    ''' starting with S. If any one fails, Total is not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc

            CON = mCONCEPTOS
            PER = mPERIODO
            TRA = mTRABAJADOR


            If CON("53B").Capturado Then
                ' VB's And does not short-circuit, so the category, company and branch expressions
                ' are all evaluated even when the first one is false.
                If Mid(PER.Categoria.Trim, 1, 1) = "Q" And TRA.ClaveCompania.Trim = "003" And TRA.ClaveSucursal.Trim = "043" Then
                    If PER.IsMesInicio Then
                        ' CategoriaFactor is not trimmed, so a leading space makes this test fail.
                        If Mid(TRA.CategoriaFactor, 1, 1) = "S" Then
                            CON("53B").Total = CON("53B").Cap1
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as 53B on key 53BR, but without the company and branch restriction.
    ''' </summary>
    Public Function d_53B_R_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc

            CON = mCONCEPTOS
            PER = mPERIODO
            TRA = mTRABAJADOR


            If CON("53BR").Capturado Then
                If Mid(PER.Categoria.Trim, 1, 1) = "Q" Then
                    If PER.IsMesInicio Then
                        If Mid(TRA.CategoriaFactor, 1, 1) = "S" Then
                            CON("53BR").Total = CON("53BR").Cap1
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_53B_R_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Identical gating to 53B, applied to concept 53C.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc

            CON = mCONCEPTOS
            PER = mPERIODO
            TRA = mTRABAJADOR


            If CON("53C").Capturado Then
                If Mid(PER.Categoria.Trim, 1, 1) = "Q" And TRA.ClaveCompania.Trim = "003" And TRA.ClaveSucursal.Trim = "043" Then
                    If PER.IsMesInicio Then
                        If Mid(TRA.CategoriaFactor, 1, 1) = "S" Then
                            CON("53C").Total = CON("53C").Cap1
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Identical gating to 53BR, applied to concept 53CR.
    ''' </summary>
    Public Function d_53C_R_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            Dim PER As CLS_PERIODO
            Dim TRA As CLS_TRABAJADORc

            CON = mCONCEPTOS
            PER = mPERIODO
            TRA = mTRABAJADOR


            If CON("53CR").Capturado Then
                If Mid(PER.Categoria.Trim, 1, 1) = "Q" Then
                    If PER.IsMesInicio Then
                        If Mid(TRA.CategoriaFactor, 1, 1) = "S" Then
                            CON("53CR").Total = CON("53CR").Cap1
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_53C_R_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors the savings-fund amount into both 54 and 54A. The amount comes from a nonzero
    ''' captured Cap1, or otherwise from concept 42's total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS

            If CON("54").Capturado Then
                ' A concept that is captured but has Cap1 = 0 leaves both 54 and 54A unchanged.
                ' They are not zeroed and not taken from 42.
                If CON("54").Cap1 <> 0 Then
                    CON("54").Total = CON("54").Cap1 : CON("54A").Total = CON("54").Cap1
                End If
            Else
                ' Both entries receive the same value. With 42 = 120, 54 and 54A each become 120.
                CON("54").Total = CON("42").Total : CON("54A").Total = CON("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' R variant of the savings-fund rule, using 54R, 54AR and 42R.
    ''' </summary>
    Public Function d_54_R_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS

            If CON("54R").Capturado Then
                If CON("54R").Cap1 <> 0 Then
                    ' Here too, a captured concept with Cap1 = 0 leaves both 54R and 54AR
                    ' unchanged.
                    CON("54R").Total = CON("54R").Cap1 : CON("54AR").Total = CON("54R").Cap1
                End If
            Else
                CON("54R").Total = CON("42R").Total : CON("54AR").Total = CON("42R").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
End Class
