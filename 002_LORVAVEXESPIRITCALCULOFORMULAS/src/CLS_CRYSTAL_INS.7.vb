' These functions each compute one payroll concept for a single worker and period, reading and
' writing entries of the keyed concept collection CONCEPTOS, the accumulated values in ANUALES and
' settings on the global parameter object gPARAMS02. Each one reads day-count concepts and any
' captured override (Capturado, Cap1 to Cap3), sets a Total, and often splits it into Exento and
' Gravado. Several of them add a taxable amount to the PGR1 or PSGR totals, and the tax functions
' read those two totals, so the functions that add to them have to run before the tax functions
' for those amounts to count. Every function catches its own exceptions and shows them in a
' MessageBox instead of passing them on, so values written before an error stay in place and the
' caller carries on.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "NOMINA"
    ''' <summary>
    ''' Computes concept 45 and its exempt share from a captured amount or a wage percentage, caps
    ''' the exempt part, and writes the same exempt amount to 49 and EX49. The taxable excess goes
    ''' into PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SalarioMinimo As Double
            Dim TopeEM As Double
            Dim TopeEMpend As Double
            Dim UMAGeneral As Double
            Dim DiasAcumTRabajador As Double

            Dim DiasTRabajador As Double
            ' Days counted for this period: the sum of the four day concepts.
            DiasTRabajador = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            ' Subtracting the difference DAUS minus DIASO takes off DAUS days and adds DIASO days.
            DiasTRabajador -= CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total
            ' A worker hired inside the period is counted from the hire date, both ends included.
            ' For example, hired on the 10th with the period ending on the 15th: DateDiff gives 5,
            ' plus 1 gives 6 days. This replaces the sum above.
            If TRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And TRABAJADOR.FechaIngreso <= PERIODO.FechaFinal Then DiasTRabajador = DateDiff(DateInterval.Day, TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1

            ' The same day formula applied to the monthly accumulated values.
            DiasAcumTRabajador = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            DiasAcumTRabajador -= ANUALES("DAUS").AcumuladoMensual - ANUALES("DIASO").AcumuladoMensual

            Dim DiasPeriodosAnteriores As Double = DiasTRabajador + DiasAcumTRabajador

            Dim d_31 As Double
            Dim PorcentSalario As Double
            Dim ValesDespensa As Double

            Dim Dias As Integer = DateTime.DaysInMonth(VB.Year(PERIODO.FechaInicial), VB.Month(PERIODO.FechaInicial))
            ' Two separate flags choose the base: AplicaUma = "SI" sets the cap that depends on
            ' days, and Exento_UMA sets the monthly exempt cap. Each one picks either the daily
            ' UMA or the minimum wage.
            SalarioMinimo = IIf(CONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMAGeneral = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Upper limit on the computed amount: base times 15 days plus the DPEND days of this
            ' period.
            TopeEMpend = SalarioMinimo * (15 + CONCEPTOS("DPEND").Total)
            TopeEM = UMAGeneral * 30

            ' The exempt cap is 30 base days, minus what EX49 has already used this month. It is
            ' clamped to zero so it never goes negative.
            TopeEM = TopeEM - ANUALES("EX49").AcumuladoMensual

            TopeEM = IIf(TopeEM <= 0, 0, TopeEM)

            d_31 = 0
            ' A captured non-zero Cap1 is used as the amount. Only the exempt cap applies to it,
            ' not TopeEMpend.
            If CONCEPTOS("45").Capturado Then
                If Not CONCEPTOS("45").Cap1 = 0 Then
                    d_31 = CONCEPTOS("45").Cap1
                Else
                    d_31 = 0
                End If
                If d_31 > TopeEM Then
                    ValesDespensa = TopeEM
                Else
                    ValesDespensa = d_31
                End If
            Else
                ' Category "S" uses the ValesDespensaSp percentage. Every other category uses
                ' ValesDespensaCp, except the CEU and CJQ factor types, which are fixed at 5%.
                If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    PorcentSalario = gPARAMS02.ValesDespensaSp
                    d_31 = TRABAJADOR.SueldoDiario * DiasTRabajador * PorcentSalario
                Else
                    PorcentSalario = gPARAMS02.ValesDespensaCp
                    If TRABAJADOR.TipoFactor.Trim = "CEU" Or TRABAJADOR.TipoFactor.Trim = "CJQ" Then PorcentSalario = 0.05
                    d_31 = TRABAJADOR.SueldoDiario * DiasTRabajador * PorcentSalario
                End If

                ' The amount is capped first by TopeEMpend, then its exempt part by TopeEM.
                ' Example: wage 500, 15 days, 5% gives 375. Base 100 and DPEND 0 give TopeEMpend
                ' 1500, so 375 stays. TopeEM is 3000 minus 2800 already used, giving 200, so
                ' ValesDespensa is 200.
                If d_31 > TopeEMpend Then d_31 = TopeEMpend
                If d_31 > TopeEM Then
                    ValesDespensa = TopeEM
                Else
                    ValesDespensa = d_31
                End If

            End If

            ' Nothing is written unless the amount is positive. Continuing the example: 45 Total
            ' 375, Exento 200, 49 and EX49 200, and PSGR grows by 175.
            If d_31 > 0 Then
                CONCEPTOS("45").Total = d_31
                CONCEPTOS("45").Exento = ValesDespensa
                CONCEPTOS("49").Total = ValesDespensa
                CONCEPTOS("EX49").Total = ValesDespensa
                CONCEPTOS("PSGR").Total += (CONCEPTOS("45").Total - CONCEPTOS("45").Exento)
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the 45A complement, which is fully taxable. A captured amount is prorated by worked
    ''' days, with rules chosen by company, branch and category. Without a capture, only company 006
    ''' category "C" gets a computed amount.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES
            PERIODO = mPERIODO

            ' The total is reset first, so any worker who matches no branch below ends up with 0.
            CONCEPTOS("45A").Total = 0
            ' Called before any worker field is read in this function.
            TRABAJADOR.LoadKardexBasico()

            Dim Dias As Double
            Dim DiasTRabajador As Double
            Dim DiasAcumTRabajador As Double
            Dim DiasPeriodosAnteriores As Double

            Dim SalarioMinimo As Double
            Dim TopeEM As Double

            Dias = DateTime.DaysInMonth(VB.Year(PERIODO.FechaInicial), VB.Month(PERIODO.FechaInicial))

            ' Worked days: the four day concepts minus DAUS plus DIASO. The accumulated monthly
            ' days are built the same way.
            DiasTRabajador = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DiasTRabajador -= CONCEPTOS("DAUS").Total
            DiasTRabajador += CONCEPTOS("DIASO").Total

            DiasAcumTRabajador = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            DiasAcumTRabajador -= ANUALES("DAUS").AcumuladoMensual
            DiasAcumTRabajador += ANUALES("DIASO").AcumuladoMensual

            DiasPeriodosAnteriores = DiasTRabajador + DiasAcumTRabajador

            SalarioMinimo = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap for the computed case: the base from AplicaUma times the worked days.
            TopeEM = SalarioMinimo * DiasTRabajador

            ' The company keys 001/004, 005, 002/003 and 006 do not overlap, so at most one branch
            ' writes. Category "C" divides Cap1 by a fixed 30 days, and the others divide by the
            ' calendar days of the month. Example: Cap1 600 and 15 days gives 300 for "C", or
            ' 290.32 for the others in a 31-day month.
            If CONCEPTOS("45A").Capturado Then
                If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "004" Then 'FARMACIAS
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasTRabajador   'Cantdo Total a Pagar  CLINICOS
                    Else
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / Dias) * DiasTRabajador  'Cantdo Total a Pagar  ADMINISTRATIVOS
                    End If
                End If

                If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then 'LUZ Y SONIDO
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasTRabajador
                    Else
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / Dias) * DiasTRabajador  'Cantdo Total a Pagar  ADMINISTRATIVOS
                    End If
                End If

                If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "012" Then 'LUZ Y SONIDO
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasTRabajador
                    Else
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / Dias) * DiasTRabajador  'Cantdo Total a Pagar  ADMINISTRATIVOS
                    End If
                End If

                If TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Then 'LAVANDERIA, PAPELERIA,  
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasTRabajador   'Cantdo Total a Pagar  SERVICIO
                    Else
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / Dias) * DiasTRabajador  'Cantdo Total a Pagar  ADMINISTRATIVOS
                    End If
                End If

                ' For company 006, only category "S" gets a captured amount. Other categories stay
                ' at 0.
                If TRABAJADOR.ClaveCompania.Trim = "006" Then ' INTERHOSPITALARIOS      
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / Dias) * DiasTRabajador  'Cantdo Total a Pagar  SERVICIO
                    End If
                End If
            Else
                If TRABAJADOR.ClaveCompania.Trim = "006" Then ' INTERHOSPITALARIOS
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        SalarioMinimo = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TopeEM = SalarioMinimo * DiasTRabajador
                        ' 10% of the daily wage times days, capped at base times days. Example:
                        ' wage 1500 and 15 days gives 2250. With a base of 100 the cap is 1500, so
                        ' Total is 1500.
                        CONCEPTOS("45A").Total = TRABAJADOR.SueldoDiario * 0.1 * DiasTRabajador
                        If CONCEPTOS("45A").Total > TopeEM Then CONCEPTOS("45A").Total = TopeEM
                    End If
                End If
            End If
            ' No exemption, so Gravado always equals Total.
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 from the first non-zero capture and splits it as fully taxable or fully
    ''' exempt according to gPARAMS02.Subsidio_Incap.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            ' A value of zero leaves concept 46 untouched. Any non-zero value runs the
            ' calculation.
            If gPARAMS02.Subsidio_Incap Then
                'TOTAL
                'EXENTO:TRUE:GRAVADO:FALSE
                ' EXENTO:FALSE:GRAVADO:TRUE
                If Not CONCEPTOS("46").Cap1 = 0 Then
                    ' Cap1 is days paid at 40% of the daily wage, for example 400 times 0.4 times
                    ' 3 days = 480. Cap2 is days at the full wage, and Cap3 is a fixed amount. If
                    ' all three are zero, the existing Total is kept.
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS("46").Cap1
                ElseIf Not CONCEPTOS("46").Cap2 = 0 Then
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("46").Cap2
                ElseIf Not CONCEPTOS("46").Cap3 = 0 Then
                    CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
                End If
                ' A setting of 1 makes the whole amount taxable and 2 makes it exempt. Any other
                ' non-zero value sets Total but leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    CONCEPTOS("46").Exento = 0
                    CONCEPTOS("46").Gravado = CONCEPTOS("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    CONCEPTOS("46").Exento = CONCEPTOS("46").Total
                    CONCEPTOS("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 50 from the first non-zero of Cap1, Cap2 and Cap3, and adds it to PGR1 as fully
    ''' taxable income.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not CONCEPTOS("50").Cap1 = 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
            ElseIf Not CONCEPTOS("50").Cap2 = 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
            ElseIf Not CONCEPTOS("50").Cap3 = 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
            End If
            ' If all captures are zero, the Total already on 50 is kept and that value is what
            ' gets added to PGR1. This runs on every call, so each call adds again.
            CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total
            CONCEPTOS("50").Exento = 0
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_50 for concept 56B: the first non-zero capture becomes Total, which is
    ''' added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            If Not CONCEPTOS("56B").Cap1 = 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
            ElseIf Not CONCEPTOS("56B").Cap2 = 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap2
            ElseIf Not CONCEPTOS("56B").Cap3 = 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("56B").Total
            CONCEPTOS("56B").Exento = 0
            CONCEPTOS("56B").Gravado = CONCEPTOS("56B").Total - CONCEPTOS("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 890Z takes Cap1 only when it is captured. Otherwise its Total is left unchanged.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("890Z").Capturado Then
                CONCEPTOS("890Z").Total = CONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 590Z takes Cap1 only when it is captured. Otherwise its Total is left unchanged.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("590Z").Capturado Then
                CONCEPTOS("590Z").Total = CONCEPTOS("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the withholding 51B on amounts whose concept has Reglamento 86. Each amount is
    ''' taxed at the marginal rate found by adding its monthly share to a base monthly wage and
    ''' comparing the tax with and without it.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim IMPUESTOS8603 As New CLS_IMPUESTOS
        Dim IMPUESTOS860309 As New CLS_IMPUESTOS
        Dim IMPUESTOScomplete As New CLS_IMPUESTOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            Dim dias As Integer
            dias = DateTime.DaysInMonth(VB.Year(mPERIODO.FechaInicial), VB.Month(mPERIODO.FechaInicial))

            Dim ingresogravado As Double
            ' The base monthly income is always 30 times the daily wage, whatever the calendar
            ' month.
            ingresogravado = mTRABAJADOR.SueldoDiario * 30

            Dim d_51 As Double
            Dim d_51_PTU As Double

            Dim periodosproyectadosPTU As Double

            d_51 = 0
            d_51_PTU = 0
            Dim ISPTPTU As Double
            Dim ISPTExPTU As Double
            Dim ISPTDifPTU As Double
            Dim ISPTReglamentoPTU As Double
            Dim ImporteA913PTU As Double
            Dim ingresogravadoPTU As Double

            Dim ISPTReglamento As Double

            ' Tax on the base income alone. The 08A and 31A blocks compare against this.
            IMPUESTOS8603.CalculoReglamento113SinSubsEmp_(ingresogravado)

            ' A captured 51B replaces the whole calculation.
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                ' ----- INICIA PTU -------------------------------------
                If CONCEPTOS("08A").Reglamento = 86 Then
                    ImporteA913PTU = CONCEPTOS("08A").Total

                    ' Monthly share of the amount: A / 365 × 30.4. Example: A = 3650 gives 304. If
                    ' the tax on base + 304 exceeds the base tax by 30.4, the rate is 0.1 and the
                    ' withholding is 365.
                    ISPTReglamentoPTU = ImporteA913PTU / 365 * 30.4

                    ingresogravadoPTU = ingresogravado + ISPTReglamentoPTU

                    IMPUESTOS860309.CalculoReglamento113SinSubsEmp_(ingresogravadoPTU)

                    ' The object is reused by all three blocks. Each block calls it with its own
                    ' base just before reading ISPT.
                    ISPTDifPTU = IMPUESTOS860309.ISPT - IMPUESTOS8603.ISPT

                    If Not ISPTReglamentoPTU = 0 Then
                        ISPTExPTU = ISPTDifPTU / ISPTReglamentoPTU
                        d_51_PTU = ImporteA913PTU * ISPTExPTU
                    Else
                        d_51_PTU = 0
                    End If

                Else
                    d_51_PTU = 0
                End If
                ' ------ FIN PTU --------------------------------
                If CONCEPTOS("31").Reglamento = 86 Then
                    ' For 31, only the taxable part (31 minus EX31) is used, and 16A is added to
                    ' both the with and without bases. The comparison therefore uses its own
                    ' baseline, IMPUESTOScomplete, instead of IMPUESTOS8603.
                    ImporteA913PTU = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total

                    ISPTReglamentoPTU = ImporteA913PTU / 365 * 30.4

                    ingresogravadoPTU = ingresogravado + ISPTReglamentoPTU + CONCEPTOS("16A").Total

                    IMPUESTOS860309.CalculoReglamento113SinSubsEmp_(ingresogravadoPTU)
                    IMPUESTOScomplete.CalculoReglamento113SinSubsEmp_(ingresogravado + CONCEPTOS("16A").Total)

                    ISPTDifPTU = IMPUESTOS860309.ISPT - IMPUESTOScomplete.ISPT

                    If Not ISPTReglamentoPTU = 0 Then
                        ISPTExPTU = ISPTDifPTU / ISPTReglamentoPTU
                        d_51 += ImporteA913PTU * ISPTExPTU
                    Else
                        d_51 += 0
                    End If
                Else
                    d_51 += 0
                End If
                ' 31A follows the 08A method, against the plain base tax, but adds to d_51.
                If CONCEPTOS("31A").Reglamento = 86 Then
                    ImporteA913PTU = CONCEPTOS("31A").Total

                    ISPTReglamentoPTU = ImporteA913PTU / 365 * 30.4

                    ingresogravadoPTU = ingresogravado + ISPTReglamentoPTU

                    IMPUESTOS860309.CalculoReglamento113SinSubsEmp_(ingresogravadoPTU)

                    ISPTDifPTU = IMPUESTOS860309.ISPT - IMPUESTOS8603.ISPT

                    If Not ISPTReglamentoPTU = 0 Then
                        ISPTExPTU = ISPTDifPTU / ISPTReglamentoPTU
                        d_51 += ImporteA913PTU * ISPTExPTU
                    Else
                        d_51 += 0
                    End If
                Else
                    d_51 += 0
                End If

                ' Adds the 08A result to the 31 and 31A results and floors the total at zero.
                CONCEPTOS("51B").Total = d_51 + d_51_PTU
                If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace it. It hands the whole calculation to
    ''' MOD_FUNCIONES.CalculaISRNominaSegunTabla.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's income tax (IMP1) and credit (CRED), then nets them into 51, or into
    ''' 51A when the result is negative. Mid-month the monthly amounts are projected and prorated.
    ''' At month end the full-month tax is settled against what was already charged.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim dtFalta As DataTable

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim Excedencia As Double
            Dim ISPT As Double
            Dim SUBEMPLEO As Double
            Dim CREDITO_AL_SALARIO As Double
            Dim CREDITO_SUBSIDIO As Double
            Dim DIAS_JORNADA_SEMANA As Double
            Dim DIAS_JORNADA_MES As Double
            Dim PL_EVENTUAL As Double
            Dim FaltasValesGral As Double
            Dim DIAS_FALTA_Y_VALE_DES As Double
            Dim DIAS_FALTA_Y_VALE_DES_ACUM As Double

            Dim dias_mes As Double = gPARAMS02.DiasProyecta
            Dim ingresogravadoTotal As Double

            ' Days in this period: DVIG + SEPD + DPEND + DVAC + DIASC minus DAUS. The accumulated
            ' total adds the same concepts from earlier in the month.
            PL_EVENTUAL = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
            PL_EVENTUAL = PL_EVENTUAL - CONCEPTOS("DAUS").Total
            DIAS_FALTA_Y_VALE_DES_ACUM = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("DIASC").AcumuladoMensual
            DIAS_FALTA_Y_VALE_DES_ACUM = DIAS_FALTA_Y_VALE_DES_ACUM - ANUALES("DAUS").AcumuladoMensual
            DIAS_FALTA_Y_VALE_DES = PL_EVENTUAL + DIAS_FALTA_Y_VALE_DES_ACUM

            ' With no taxable income in PGR1 or PSGR, IMP1, SUBS and CRED are all set to zero.
            If (CONCEPTOS("PGR1").Total + CONCEPTOS("PSGR").Total) > 0 Then
                If PERIODO.IsMesFin Then
                    ' At month end, the base is the actual month total: accumulated plus current,
                    ' for both PGR1 and PSGR. It is zero when the period has no days.
                    ingresogravadoTotal = IIf(PL_EVENTUAL > 0, ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + ANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total, 0)
                Else
                    ' Mid-month, the income so far is scaled to DiasProyecta days. Example: 7500
                    ' over 15 days with DiasProyecta 30.4 gives 15200. IIf evaluates both
                    ' arguments, and Double division by zero gives Infinity or NaN rather than an
                    ' exception.
                    ingresogravadoTotal = IIf(PL_EVENTUAL > 0, ((ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + ANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total) / DIAS_FALTA_Y_VALE_DES) * dias_mes, 0)
                End If
                ' The first non-zero PGR1 capture replaces both the concept total and the tax base
                ' directly, with no projection.
                If Not CONCEPTOS("PGR1").Cap1 = 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    ingresogravadoTotal = CONCEPTOS("PGR1").Total
                ElseIf Not CONCEPTOS("PGR1").Cap2 = 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    ingresogravadoTotal = CONCEPTOS("PGR1").Total
                ElseIf Not CONCEPTOS("PGR1").Cap3 = 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    ingresogravadoTotal = CONCEPTOS("PGR1").Total
                End If

                Dim IMPUESTOS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresogravadoTotal)
                Dim IMPUESTOS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresogravadoTotal)
                Dim IMPUESTOS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresogravadoTotal)

                LimiteInferior = IMPUESTOS113.LimiteInferior
                CuotaFija = IMPUESTOS113.CuotaFija
                Excedente = IMPUESTOS113.Excedente / 100
                ' Bracket tax: (base minus lower limit) × rate, where the table rate is a
                ' percentage, plus the fixed fee.
                Excedencia = (ingresogravadoTotal - LimiteInferior) * Excedente + CuotaFija

                If PERIODO.IsMesFin Then
                    ' At month end, tax already charged this month is subtracted, leaving the
                    ' remainder for this period. The result goes negative if more was charged than
                    ' the month requires.
                    Excedencia = Excedencia - ANUALES("IMP1").AcumuladoMensual
                Else
                    ' Mid-month, the monthly tax is prorated to this period's days. Example: 1520
                    ' / 30.4 × 15 = 750.
                    Excedencia = Excedencia / dias_mes * PL_EVENTUAL
                End If

                CONCEPTOS("IMP1").Total = Excedencia

                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                End If

                CONCEPTOS("SUBS").Total = 0

                ' The credit is the fixed amount of the table 115 row.
                CREDITO_SUBSIDIO = IMPUESTOS115.CuotaFija

                If PERIODO.IsMesFin Then
                    CREDITO_SUBSIDIO = CREDITO_SUBSIDIO - ANUALES("CRED").AcumuladoMensual
                    ' At month end, credit already given is subtracted and the remainder is
                    ' prorated by PERIODO.Dias. Mid-month, it is prorated by DiasProyecta.
                    CREDITO_SUBSIDIO = CREDITO_SUBSIDIO / PERIODO.Dias * PL_EVENTUAL
                Else
                    CREDITO_SUBSIDIO = CREDITO_SUBSIDIO / dias_mes * PL_EVENTUAL
                End If
                CONCEPTOS("CRED").Total = CREDITO_SUBSIDIO

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("SUBS").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

            '--------------------------------------------
            Dim ISPTFINAL As Double
            ' A positive net goes to 51 and a negative net to 51A, kept as a negative number. When
            ' the net is exactly zero, neither total is written.
            ISPTFINAL = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If ISPTFINAL > 0 Then
                CONCEPTOS("51").Total = ISPTFINAL
                CONCEPTOS("51A").Total = 0
            ElseIf ISPTFINAL < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ISPTFINAL
            End If

            ' The month-end correction only runs when PERC is positive.
            If PERIODO.IsMesFin And CONCEPTOS("PERC").Total > 0 Then
                Dim DIAS_DEL_MES_CALC_ISSR As Integer
                Dim PROMEDIO_PERCIBIDO_MES_ANTERIOR As Double

                DIAS_DEL_MES_CALC_ISSR = DateTime.DaysInMonth(VB.Year(PERIODO.FechaInicial), VB.Month(PERIODO.FechaInicial))
                PROMEDIO_PERCIBIDO_MES_ANTERIOR = 0
                PROMEDIO_PERCIBIDO_MES_ANTERIOR = PROMEDIO_PERCIBIDO_MES_ANTERIOR + CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total
                ' Days for the month: current plus accumulated day concepts, minus DAUS and the
                ' absolute value of DINCAP.
                PROMEDIO_PERCIBIDO_MES_ANTERIOR = PROMEDIO_PERCIBIDO_MES_ANTERIOR - (CONCEPTOS("DAUS").Total + IIf(CONCEPTOS("DINCAP").Total < 0, CONCEPTOS("DINCAP").Total * -1, CONCEPTOS("DINCAP").Total))
                PROMEDIO_PERCIBIDO_MES_ANTERIOR = PROMEDIO_PERCIBIDO_MES_ANTERIOR + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
                PROMEDIO_PERCIBIDO_MES_ANTERIOR = PROMEDIO_PERCIBIDO_MES_ANTERIOR - (ANUALES("DAUS").AcumuladoMensual + IIf(ANUALES("DINCAP").AcumuladoMensual < 0, ANUALES("DINCAP").AcumuladoMensual * -1, ANUALES("DINCAP").AcumuladoMensual))

                ' A negative IMP1 here means more tax was charged earlier in the month than the
                ' month requires. With Aplica_Dev_ISR, that excess goes to 800 as a positive
                ' amount, and 51A is set to minus the credit prorated over calendar days by the
                ' days computed above.
                If TRABAJADOR.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then

                    CONCEPTOS("800").Total = CONCEPTOS("IMP1").Total * -1
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = (CONCEPTOS("CRED").Total / DIAS_DEL_MES_CALC_ISSR * PROMEDIO_PERCIBIDO_MES_ANTERIOR) * -1
                    If CONCEPTOS("PERC").Total <= 0 Then
                        CONCEPTOS("IMP1").Total = 0
                        CONCEPTOS("CRED").Total = 0
                        CONCEPTOS("800").Total = 0
                    End If
                ElseIf Not TRABAJADOR.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                    ' Without Aplica_Dev_ISR, a negative month-end tax clears IMP1, CRED, 51 and
                    ' 51A.
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                End If

            End If

            ' Captured values override the calculated ones. 51A is checked last, so if both are
            ' captured, 51A's value wins and 51 is zeroed.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                CONCEPTOS("51A").Total = 0
            End If
            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's taxable income from the current period and the remaining periods,
    ''' computes the month's tax and credit net of what was already charged, and spreads the result
    ''' evenly over the remaining periods including this one.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim Excedencia As Double

            ' Periods left in the month, counting the current one. Example: 4 periods, current 2
            ' gives 3. The value is kept at least 1 so the divisions below stay defined.
            Dim dias_mes As Integer = PERIODO.SecuenciasMes - (PERIODO.SecuenciaActual) + 1
            If dias_mes <= 0 Then dias_mes = 1

            Dim ingresogravado As Double

            '---> CALCULO DEL PERIODO    
            'Total de percepcion grabada anual mas la proyeccion de lo que falta
            If CONCEPTOS("PGR1").Capturado Then
                ' A captured PGR1 is used as the monthly base as it stands, without projection.
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                ingresogravado = CONCEPTOS("PGR1").Total
            Else
                ' Assumes each remaining period earns the same as this one. Example: current 3000,
                ' 3 periods left and 3000 accumulated gives 12000.
                ingresogravado = (CONCEPTOS("PGR1").Total * dias_mes) + ANUALES("PGR1").AcumuladoMensual
            End If

            ' The test is on PGR1 alone, after any capture has been applied.
            If CONCEPTOS("PGR1").Total > 0 Then
                Dim IMPUESTOS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresogravado)
                Dim IMPUESTOS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresogravado)
                Dim IMPUESTOS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresogravado)

                '========================================================
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    '<--- OBTENER IMPUESTOS PROYECTADOS DEL MES
                    LimiteInferior = IMPUESTOS113.LimiteInferior
                    CuotaFija = IMPUESTOS113.CuotaFija
                    Excedente = IMPUESTOS113.Excedente / 100

                    Excedencia = (ingresogravado - LimiteInferior) * Excedente + CuotaFija
                    ' Monthly tax on the projected base, minus tax already charged this month.
                    CONCEPTOS("IMP1").Total = Excedencia - ANUALES("IMP1").AcumuladoMensual
                End If

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    Dim CREDITO_SUBSIDIO As Double
                    CREDITO_SUBSIDIO = IMPUESTOS115.CuotaFija
                    ' Credit for the month minus credit already given. Both IMP1 and CRED are then
                    ' divided by the periods left, so each remaining period takes an equal share.
                    ' Example: 900 remaining over 3 periods gives 300.
                    CONCEPTOS("CRED").Total = CREDITO_SUBSIDIO - ANUALES("CRED").AcumuladoMensual
                End If
                '<--- OBTNER IMPUESTOS PARA EL PERIODO
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / dias_mes
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / dias_mes
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            Dim ISPTFINAL As Double
            ISPTFINAL = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ' Same netting as in d_51_ISPT_. A zero net leaves 51 and 51A unchanged.
            If ISPTFINAL > 0 Then
                CONCEPTOS("51").Total = ISPTFINAL
                CONCEPTOS("51A").Total = 0
            ElseIf ISPTFINAL < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ISPTFINAL
            End If

            '<--- VERIFICAR SI EXISTE UN AJUSTE AL IMPUESTO ACUMULADO O CUOTA
            If CONCEPTOS("51").Capturado Then
                ' The first non-zero capture wins. If all three are zero, the computed 51 is kept,
                ' but 51A is still zeroed.
                If Not CONCEPTOS("51").Cap1 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf Not CONCEPTOS("51").Cap2 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf Not CONCEPTOS("51").Cap3 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                If Not CONCEPTOS("51A").Cap1 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf Not CONCEPTOS("51A").Cap2 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf Not CONCEPTOS("51A").Cap3 = 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If

                ' 51A is applied last, so when both 51 and 51A are captured, 51 ends up at zero.
                CONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


#End Region

End Class
