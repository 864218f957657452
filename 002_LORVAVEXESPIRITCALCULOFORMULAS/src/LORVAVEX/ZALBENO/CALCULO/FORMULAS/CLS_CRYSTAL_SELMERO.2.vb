' Computes payroll concept amounts and income-tax withholding for one worker and one period by
' reading and writing entries of the concept collection, keyed by concept code. Each entry carries
' captured values Cap1 to Cap3, a Capturado flag, a Total and its Exento/Gravado split, and the
' annual collection supplies month-to-date accumulations. The 45A, 50 and 56B methods add their
' totals to PGR1, which both 51 methods read as the taxable base, so those must run earlier and
' only once per worker. Each method catches its own errors and shows them in a message box,
' keeping whatever it wrote before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vCollectionGrav As CLS_COLLECTION_CONCEPTOS, _
           vCollectionExento As CLS_COLLECTION_CONCEPTOS

        Dim vDiasTrabajados As Double
        Dim vAcumula31 As Double
        Dim vDiasPeriodo As Double
        Dim vImporte45 As Double

        Dim vMaxValesDespensa As Double
        Dim vGravadoValesDespensa As Double
        Dim vDiasMes As Integer
        Dim vFactor As Double

        Dim vPeriodo As CLS_PERIODO
        Dim vTrabajador As CLS_TRABAJADORc
        Dim acumulado45A As Double
        Try
            vPeriodo = mPERIODO
            vTrabajador = mTRABAJADOR
            vCollectionGrav = mCONCEPTOS
            vCollectionExento = mANUALES


            ' Working days are DVIG+DVAC+SEPD+DPEND, and the next line subtracts (DAUS - DIASO),
            ' so DAUS is removed and DIASO is added back; e.g. 15 vigent days with 2 DAUS and 1
            ' DIASO give 14.
            vDiasTrabajados = vCollectionGrav("DVIG").Total + vCollectionGrav("DVAC").Total + vCollectionGrav("SEPD").Total + vCollectionGrav("DPEND").Total
            vDiasTrabajados -= vCollectionGrav("DAUS").Total - vCollectionGrav("DIASO").Total
            ' A worker hired inside the period gets calendar days from hire date to period end,
            ' inclusive, replacing the concept-based count and ignoring absences; e.g. hired on
            ' the 10th of a period ending the 15th gives 6.
            If vTrabajador.FechaIngreso >= vPeriodo.FechaInicial And vTrabajador.FechaIngreso <= vPeriodo.FechaFinal Then
                vDiasTrabajados = DateDiff(DateInterval.Day, vTrabajador.FechaIngreso, vPeriodo.FechaFinal) + 1
            End If
            ' The same day formula over month-to-date accumulations, so vDiasPeriodo counts the
            ' month's days so far including this period; only the month-end company branches use
            ' it.
            vAcumula31 = vCollectionExento("DVIG").AcumuladoMensual + vCollectionExento("DVAC").AcumuladoMensual + vCollectionExento("SEPD").AcumuladoMensual + vCollectionExento("DPEND").AcumuladoMensual
            vAcumula31 -= vCollectionExento("DAUS").AcumuladoMensual - vCollectionExento("DIASO").AcumuladoMensual
            vDiasPeriodo = vDiasTrabajados + vAcumula31
            ' Days in the calendar month of the period start, e.g. 28 for a non-leap February;
            ' used to prorate fixed monthly amounts.
            vDiasMes = System.DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
            vFactor = IIf(vTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The ceiling is the daily UMA or minimum-wage factor times (15 + DPEND days); e.g.
            ' factor 100 with DPEND 0 gives 1500. It is computed before vFactor is reassigned
            ' below, so the later factors never change the ceiling.
            vMaxValesDespensa = vFactor * (15 + vCollectionGrav("DPEND").Total)
            vGravadoValesDespensa = 0

            ' A captured concept 45 takes precedence over every formula: a nonzero Cap1 is used as
            ' the amount (still limited by the ceiling), and a zero Cap1 gives zero.
            If vCollectionGrav("45").Capturado Then
                If vCollectionGrav("45").Cap1 <> 0 Then
                    '  ----------------------  Captura de monto total 45  ----------------------
                    vGravadoValesDespensa = vCollectionGrav("45").Cap1
                Else
                    vGravadoValesDespensa = 0
                End If
            ElseIf vTrabajador.CategoriaFactor.Trim = "S" Then
                '  -----------------------------------------------------------------------------------------------------------------------   
                ' ESTA CONDICION ES EXCLUSIVA PARA TRABAJADORES SINDICALIZADOS 
                '  ------------------------------------------------------------------------------------------------------------------------

                If vTrabajador.ClaveCompania.Trim <> "009" And vTrabajador.ClaveCompania.Trim <> "012" And
                       vTrabajador.ClaveCompania.Trim <> "002" And vTrabajador.ClaveCompania.Trim <> "003" And
                       vTrabajador.ClaveCompania.Trim <> "006" Then

                    '---------------------------------------------TODAS LAS EMPRESAS MENOS 009, 012, 002, 003 Y 006---------------------------------------------
                    vFactor = gPARAMS02.ValesDespensaSp
                    ' For unionized workers of companies outside the five listed, the amount is
                    ' daily wage × working days × the ValesDespensaSp parameter.
                    vGravadoValesDespensa = vTrabajador.SueldoDiario * vDiasTrabajados * vFactor
                ElseIf (vTrabajador.ClaveCompania.Trim = "009" And vTrabajador.TipoFactor.Trim = "SPB") Then
                    '---------------------------------------------SOLO (009)---------------------------------------------

                    vGravadoValesDespensa = (135 / vDiasMes) * vDiasTrabajados
                ElseIf (vTrabajador.ClaveCompania.Trim = "009" And vTrabajador.TipoFactor.Trim = "SNB") Then
                    ' Company 009 prorates a fixed monthly amount by calendar-month days: 135 for
                    ' SPB, 350 for SNB, e.g. 350/30×15 = 175; any other TipoFactor matches no
                    ' branch and leaves 0.
                    vGravadoValesDespensa = (350 / vDiasMes) * vDiasTrabajados
                ElseIf vTrabajador.ClaveCompania.Trim = "012" Then
                    'SOLO (012)---------------------------------------------
                    vGravadoValesDespensa = (gPARAMS02.ValesDespensaSc / vPeriodo.Dias) * vDiasTrabajados
                ElseIf (vTrabajador.ClaveCompania.Trim = "006" And vPeriodo.IsMesFin) Then
                    ' Company 006 pays only at month end: what remains of 250 after concept 45's
                    ' month-to-date amount, spread over the month's days; e.g. 100 already paid, a
                    ' 30-day month and 30 days gives 150.
                    acumulado45A = 250 - vCollectionExento("45").AcumuladoMensual
                    vGravadoValesDespensa = (acumulado45A / vDiasMes) * vDiasPeriodo
                ElseIf (vTrabajador.ClaveCompania.Trim = "002" And vPeriodo.IsMesFin And vTrabajador.TipoFactor.Trim = "SPA" And vDiasPeriodo >= 21) Then
                    ' Company 002 pays flat amounts only at month end: SPA needs at least 21 days,
                    ' SNA strictly more than 21, so SNA with exactly 21 days gets 0. Outside month
                    ' end, 002, 003 and 006 unionized workers get 0.
                    vGravadoValesDespensa = 440
                ElseIf (vTrabajador.ClaveCompania.Trim = "002" And vPeriodo.IsMesFin And vTrabajador.TipoFactor.Trim = "SNA" And vDiasPeriodo > 21) Then
                    vGravadoValesDespensa = 470
                ElseIf (vTrabajador.ClaveCompania.Trim = "003" And vPeriodo.IsMesFin) Then
                    ' Company 003 prorates 530 by calendar-month days over the month's accumulated
                    ' days, only at month end.
                    vGravadoValesDespensa = (530 / vDiasMes) * vDiasPeriodo
                End If

            ElseIf vTrabajador.ClaveCompania.Trim <> "009" Then
                ' Non-unionized workers of any company except 009 get daily wage × working days ×
                ' the ValesDespensaCp parameter.
                vFactor = gPARAMS02.ValesDespensaCp
                vGravadoValesDespensa = vTrabajador.SueldoDiario * vDiasTrabajados * vFactor
            ElseIf vTrabajador.ClaveCompania.Trim = "009" Then
                ' This branch is reached only for company 009: 8% of daily wage per working day,
                ' e.g. 300×0.08×15 = 360.
                vGravadoValesDespensa = vTrabajador.SueldoDiario * 0.08 * vDiasTrabajados
            End If
            ' Any amount above the ceiling computed earlier is cut to it, whichever branch
            ' produced it.
            If vGravadoValesDespensa > vMaxValesDespensa Then
                vGravadoValesDespensa = vMaxValesDespensa
            End If
            vCollectionGrav("45").Total = vGravadoValesDespensa
            ' Because Total was already limited, vImporte45 equals Total, so concept 49 records
            ' the whole amount as exempt and 45's Gravado comes out as zero.
            vImporte45 = IIf(vCollectionGrav("45").Total <= vMaxValesDespensa, vCollectionGrav("45").Total, vMaxValesDespensa)
            vCollectionGrav("49").Total = vImporte45
            vCollectionGrav("49").Exento = vImporte45
            vCollectionGrav("45").Gravado = vCollectionGrav("45").Total - vCollectionGrav("49").Exento

        Catch ex As Exception
            ' The message includes the worker's key so the failing worker can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + vTrabajador.Clave.Trim + "): " + ex.Message)


        End Try
    End Function

    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vCollectionGrav As CLS_COLLECTION_CONCEPTOS, _
           vCollectionExento As CLS_COLLECTION_CONCEPTOS

        Dim vDiasTrabajados As Double
        Dim vDiasMes As Double
        Dim vAcumula31 As Double
        Dim vDiasPeriodo As Double
        Dim acumulado45A As Double
        Dim vSalario As Double
        Dim vPeriodo As CLS_PERIODO

        Try
            vCollectionGrav = mCONCEPTOS
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            vCollectionExento = mANUALES
            vPeriodo = mPERIODO
            ' Resetting first means any company, branch or category that matches no branch below
            ' ends with 45A at 0.
            vCollectionGrav("45A").Total = 0
            vTrabajador.LoadKardexBasico()
            vDiasMes = System.DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
            ' Same working-day count as concept 45: DAUS removed and DIASO added.
            vDiasTrabajados = vCollectionGrav("DVIG").Total + vCollectionGrav("DVAC").Total + vCollectionGrav("SEPD").Total + vCollectionGrav("DPEND").Total
            vDiasTrabajados -= vCollectionGrav("DAUS").Total
            vDiasTrabajados += vCollectionGrav("DIASO").Total

            vAcumula31 = vCollectionExento("DVIG").AcumuladoMensual + vCollectionExento("DVAC").AcumuladoMensual + vCollectionExento("SEPD").AcumuladoMensual + vCollectionExento("DPEND").AcumuladoMensual
            vAcumula31 -= vCollectionExento("DAUS").AcumuladoMensual
            vAcumula31 += vCollectionExento("DIASO").AcumuladoMensual
            vDiasPeriodo = vDiasTrabajados + vAcumula31


            vSalario = GetSalarioMinimo_(vTrabajador, vPeriodo)
            acumulado45A = vSalario * vDiasTrabajados
            acumulado45A = Math.Round(acumulado45A, 0)


            ' When captured, Cap1 is treated as a monthly amount prorated by working days:
            ' category C uses a 30-day month, others the real month length; e.g. Cap1 600 and 15
            ' days give 300 for C, or 600/28×15 ≈ 321.43 in a non-leap February otherwise.
            If vCollectionGrav("45A").Capturado Then
                If vTrabajador.ClaveCompania.Trim = "001" Or vTrabajador.ClaveCompania.Trim = "004" Then
                    If vTrabajador.CategoriaFactor.Trim = "C" Then
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / 30 * vDiasTrabajados
                    Else
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / vDiasMes * vDiasTrabajados
                    End If
                End If
                ' Company 005 qualifies only for branches 005 and 012; other branches stay at 0.
                If vTrabajador.ClaveCompania.Trim = "005" And vTrabajador.ClaveSucursal.Trim = "005" Then
                    If vTrabajador.CategoriaFactor.Trim = "C" Then
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / 30 * vDiasTrabajados
                    Else
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / vDiasMes * vDiasTrabajados
                    End If
                End If
                If vTrabajador.ClaveCompania.Trim = "005" And vTrabajador.ClaveSucursal.Trim = "012" Then
                    If vTrabajador.CategoriaFactor.Trim = "C" Then
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / 30 * vDiasTrabajados
                    Else
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / vDiasMes * vDiasTrabajados
                    End If
                End If
                If vTrabajador.ClaveCompania.Trim = "002" Or vTrabajador.ClaveCompania.Trim = "003" Then
                    If vTrabajador.CategoriaFactor.Trim = "C" Then
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / 30 * vDiasTrabajados
                    Else
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / vDiasMes * vDiasTrabajados
                    End If
                End If
                ' For company 006 only category S is prorated from the capture; other categories
                ' stay at 0.
                If vTrabajador.ClaveCompania.Trim = "006" Then
                    If vTrabajador.CategoriaFactor.Trim = "S" Then
                        vCollectionGrav("45A").Total = vCollectionGrav("45A").Cap1 / vDiasMes * vDiasTrabajados
                    End If
                End If
            Else
                ' Without a capture, only company 006 category C is computed: 10% of daily wage
                ' per working day, capped at the rounded DF minimum wage × days; e.g. wage 300 and
                ' 15 days give 450 unless the cap is lower.
                If vTrabajador.ClaveCompania.Trim = "006" Then
                    If vTrabajador.CategoriaFactor.Trim = "C" Then
                        vSalario = gPARAMS02.SalarioMinimoDf
                        acumulado45A = vSalario * vDiasTrabajados
                        acumulado45A = Math.Round(acumulado45A, 0)
                        vCollectionGrav("45A").Total = vTrabajador.SueldoDiario * 0.1 * vDiasTrabajados
                        If vCollectionGrav("45A").Total > acumulado45A Then
                            vCollectionGrav("45A").Total = acumulado45A
                        End If
                    End If
                End If
            End If
            ' 45A is added to the PGR1 taxable base and kept fully taxable; running this method
            ' twice would add it twice.
            vCollectionGrav("PGR1").Total += vCollectionGrav("45A").Total
            vCollectionGrav("45A").Exento = 0
            vCollectionGrav("45A").Gravado = vCollectionGrav("45A").Total - vCollectionGrav("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try

    End Function
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCollection As CLS_COLLECTION_CONCEPTOS
        Try
            vCollection = mCONCEPTOS
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' A zero Subsidio_Incap parameter skips the method entirely and leaves concept 46 as
            ' it was.
            If gPARAMS02.Subsidio_Incap <> 0 Then
                ' The first nonzero capture picks the mode: Cap1 days at 40% of daily wage, Cap2
                ' days at full wage, or Cap3 as a fixed amount; e.g. wage 300 and Cap1 3 give 360.
                ' With all three zero, Total keeps its prior value.
                If vCollection("46").Cap1 <> 0 Then
                    vCollection("46").Total = vTrabajador.SueldoDiario * 0.4 * vCollection("46").Cap1
                ElseIf vCollection("46").Cap2 <> 0 Then
                    vCollection("46").Total = vTrabajador.SueldoDiario * vCollection("46").Cap2
                ElseIf vCollection("46").Cap3 <> 0 Then
                    vCollection("46").Total = vCollection("46").Cap3
                End If
                ' A parameter of 1 makes the whole amount taxable; any other nonzero value makes
                ' it all exempt. Concept 46 is not added to PGR1.
                vCollection("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, vCollection("46").Total)
                vCollection("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, vCollection("46").Total, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function


    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCollection As CLS_COLLECTION_CONCEPTOS
        Try
            vCollection = mCONCEPTOS
            ' The first nonzero capture becomes the total; if all three are zero, Total keeps its
            ' prior value and that value is still added to PGR1.
            If vCollection("50").Cap1 <> 0 Then
                vCollection("50").Total = vCollection("50").Cap1
            ElseIf vCollection("50").Cap2 <> 0 Then
                vCollection("50").Total = vCollection("50").Cap2
            ElseIf vCollection("50").Cap3 <> 0 Then
                vCollection("50").Total = vCollection("50").Cap3
            End If
            ' Concept 50 is fully taxable and enters the PGR1 base used by the 51 tax methods.
            vCollection("PGR1").Total += vCollection("50").Total
            vCollection("50").Exento = 0
            vCollection("50").Gravado = vCollection("50").Total - vCollection("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try

    End Function

    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vCollection As CLS_COLLECTION_CONCEPTOS
        Try
            vCollection = mCONCEPTOS
            ' Same capture precedence as concept 50; the result is fully taxable and added to
            ' PGR1.
            If vCollection("56B").Cap1 <> 0 Then
                vCollection("56B").Total = vCollection("56B").Cap1
            ElseIf vCollection("56B").Cap2 <> 0 Then
                vCollection("56B").Total = vCollection("56B").Cap2
            ElseIf vCollection("56B").Cap3 <> 0 Then
                vCollection("56B").Total = vCollection("56B").Cap3
            End If
            vCollection("PGR1").Total += vCollection("56B").Total
            vCollection("56B").Exento = 0
            vCollection("56B").Gravado = vCollection("56B").Total - vCollection("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSalarioDiario As Double
        Dim vCollection As CLS_COLLECTION_CONCEPTOS
        Dim vISPTReglamento86_1 As New CLS_IMPUESTOS
        Dim vISPTReglamento86_2 As New CLS_IMPUESTOS


        Dim vISPTReglamento113 As New CLS_IMPUESTOS
        Try
            vCollection = mCONCEPTOS
            Dim vDiasMes As Integer
            vDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            vSalarioDiario = mTRABAJADOR.SueldoDiario
            ' The daily wage is turned into a 30-day monthly salary, e.g. 300 gives 9000; the
            ' baseline tax on this salary is computed just below and reused for every concept.
            vSalarioDiario = vSalarioDiario * 30

            Dim vISPT31Reglamento86 As Double = 0
            Dim vISPT08AReglamento86 As Double = 0

            Dim vImporteReglamento86_ As Double
            Dim vImporteActual As Double
            Dim vIspt86 As Double
            Dim vTasaReglamento86 As Double
            Dim vINgresoReglamento86 As Double
            'Calculo ISPT Reglamento 113 -------------------
            vISPTReglamento86_1.CalculoReglamento113_(vSalarioDiario)

            'Calculo ISPT Reglamento 86 -------------------
            If vCollection("51B").Capturado Then
                ' A captured 51B takes Cap1 directly and skips the proportional calculation.
                vCollection("51B").Total = vCollection("51B").Cap1
            Else


                '---------------------------------------------08A
                If vCollection("08A").Reglamento = 86 Then
                    ' Each flagged amount is spread to a month as amount/365×30.4, added to the
                    ' monthly salary and taxed; the extra tax over the baseline divided by that
                    ' monthly share gives a rate applied to the full amount. E.g. 3650 gives 304 a
                    ' month; an extra tax of 30.4 gives rate 0.1 and a tax of 365.
                    vImporteReglamento86_ = vCollection("08A").Total
                    vImporteActual = (vImporteReglamento86_ / 365) * 30.4
                    vINgresoReglamento86 = vSalarioDiario + vImporteActual
                    vISPTReglamento86_2.CalculoReglamento113_(vINgresoReglamento86)
                    vIspt86 = (vISPTReglamento86_2.ISPT - vISPTReglamento86_1.ISPT)
                    ' A zero monthly share would make the rate a division by zero, so that concept
                    ' contributes nothing.
                    If vImporteActual <> 0 Then
                        vTasaReglamento86 = vIspt86 / vImporteActual
                        vISPT08AReglamento86 = vImporteReglamento86_ * vTasaReglamento86
                    Else
                        vISPT08AReglamento86 = 0
                    End If
                Else
                    vISPT08AReglamento86 = 0
                End If
                '---------------------------------------------31
                If vCollection("31").Reglamento = 86 Then
                    ' For concept 31 only the part above its exempt amount EX31 is taxed this way.
                    vImporteReglamento86_ = vCollection("31").Total - vCollection("EX31").Total
                    vImporteActual = (vImporteReglamento86_ / 365) * 30.4
                    vINgresoReglamento86 = vSalarioDiario + vImporteActual
                    vISPTReglamento86_2.CalculoReglamento113_(vINgresoReglamento86)
                    vIspt86 = (vISPTReglamento86_2.ISPT - vISPTReglamento86_1.ISPT)
                    If vImporteActual <> 0 Then
                        vTasaReglamento86 = vIspt86 / vImporteActual
                        ' Concepts 31 and 31A accumulate into the same variable; the second tax
                        ' object is recalculated before each read, so reusing it is harmless.
                        vISPT31Reglamento86 += vImporteReglamento86_ * vTasaReglamento86
                    Else
                        vISPT31Reglamento86 += 0
                    End If
                Else
                    vISPT31Reglamento86 += 0
                End If

                '---------------------------------------------31A
                If vCollection("31A").Reglamento = 86 Then
                    vImporteReglamento86_ = vCollection("31A").Total
                    vImporteActual = (vImporteReglamento86_ / 365) * 30.4
                    vINgresoReglamento86 = vSalarioDiario + vImporteActual
                    vISPTReglamento86_2.CalculoReglamento113_(vINgresoReglamento86)
                    vIspt86 = (vISPTReglamento86_2.ISPT - vISPTReglamento86_1.ISPT)
                    If vImporteActual <> 0 Then
                        vTasaReglamento86 = vIspt86 / vImporteActual
                        vISPT31Reglamento86 += vImporteReglamento86_ * vTasaReglamento86
                    Else
                        vISPT31Reglamento86 += 0
                    End If
                Else
                    vISPT31Reglamento86 += 0
                End If

                '----------------------------------------------------------------------------

                vCollection("51B").Total = vISPT31Reglamento86 + vISPT08AReglamento86
                ' A negative sum, which is possible when the tax difference is negative, is
                ' floored at zero.
                If vCollection("51B").Total < 0 Then
                    vCollection("51B").Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCollection As CLS_COLLECTION_CONCEPTOS
        Dim vImpDeno As Double
        Dim vSubsidio As Double
        Dim vIsptSubsidioNetoMes As Double
        Dim vPeriodo As CLS_PERIODO
        Dim vPGR1 As Double
        Try
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            vCollection = mCONCEPTOS
            vPeriodo = mPERIODO
            vPGR1 = vCollection("PGR1").Total
            vImpDeno = 0
            vSubsidio = 0

            ' Tax and subsidy are looked up only for a positive base; otherwise both stay 0, using
            ' the table named by the period.
            If vPGR1 > 0 Then
                vImpDeno = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, vPGR1)
                vSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, vPGR1)
            End If

            vCollection("IMP1").Total = vImpDeno
            vCollection("CRED").Total = vSubsidio
            vIsptSubsidioNetoMes = vCollection("IMP1").Total - vCollection("CRED").Total

            ' A positive net goes to 51 as tax withheld, and a negative net goes to 51A as a
            ' negative amount. A net of exactly zero writes neither, so both keep prior values.
            If vIsptSubsidioNetoMes > 0 Then
                vCollection("51").Total = vIsptSubsidioNetoMes
                vCollection("51A").Total = 0
            ElseIf vIsptSubsidioNetoMes < 0 Then
                vCollection("51").Total = 0
                vCollection("51A").Total = vIsptSubsidioNetoMes
            End If
            ' A captured 51 replaces the computed value with its first nonzero capture and clears
            ' 51A; with all captures zero, the computed 51 remains.
            If vCollection("51").Capturado Then
                vCollection("51A").Total = 0
                If vCollection("51").Cap1 <> 0 Then
                    vCollection("51").Total = vCollection("51").Cap1
                ElseIf vCollection("51").Cap2 <> 0 Then
                    vCollection("51").Total = vCollection("51").Cap2
                ElseIf vCollection("51").Cap3 <> 0 Then
                    vCollection("51").Total = vCollection("51").Cap3
                End If

            End If
            ' 51A is checked after 51, so when both are captured, 51A wins and 51 ends at 0.
            If vCollection("51A").Capturado Then
                vCollection("51").Total = 0
                If vCollection("51A").Cap1 <> 0 Then
                    vCollection("51A").Total = vCollection("51A").Cap1
                ElseIf vCollection("51A").Cap2 <> 0 Then
                    vCollection("51A").Total = vCollection("51A").Cap2
                ElseIf vCollection("51A").Cap3 <> 0 Then
                    vCollection("51A").Total = vCollection("51A").Cap3
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vCollection As CLS_COLLECTION_CONCEPTOS
        Dim vAcumula31 As CLS_COLLECTION_CONCEPTOS
        Dim vImporteISPT As Double
        Dim vImpCred As Double

        Dim vSDI_Mes As Double
        Dim vAcumulaSDI As Double
        Dim vDiasProyeccion As Double
        Dim vSueldoCorregido As Double

        Dim vTablaISPT As DataTable
        Dim vImporteImpuesto As Double
        Dim vImporteCreditoS As Double
        Dim vImpuestoSubsidioNetoMes As Double

        Dim vISPT As CLS_TABLAS_IMPUESTOS
        Dim vCRED As CLS_TABLAS_IMPUESTOS
        Dim vSUBS As CLS_TABLAS_IMPUESTOS

        Dim vPeriodo As CLS_PERIODO
        Dim vPorcentaje As Double
        Dim vISPT_ As Double
        Dim vISPT_CF As Double
        Dim vTrabajador As CLS_TRABAJADORc
        Try
            vTrabajador = mTRABAJADOR
            vCollection = mCONCEPTOS
            vPeriodo = mPERIODO
            vAcumula31 = mANUALES
            ' The projection length in days comes from a global parameter and scales partial-month
            ' income up to a monthly base.
            vDiasProyeccion = gPARAMS02.DiasProyecta

            ' Days here add DIASC, not DIASO as the voucher methods do, and subtract DAUS.
            vSDI_Mes = vCollection("DVIG").Total + vCollection("SEPD").Total + vCollection("DPEND").Total + vCollection("DVAC").Total + vCollection("DIASC").Total
            vSDI_Mes -= vCollection("DAUS").Total

            vAcumulaSDI = vAcumula31("DVIG").AcumuladoMensual + vAcumula31("SEPD").AcumuladoMensual + vAcumula31("DPEND").AcumuladoMensual + vAcumula31("DVAC").AcumuladoMensual + vAcumula31("DIASC").AcumuladoMensual
            vAcumulaSDI -= vAcumula31("DAUS").AcumuladoMensual

            ' This day-based value is only a default; it is replaced below whenever PGR1 is
            ' positive.
            vSueldoCorregido = vSDI_Mes + vAcumulaSDI

            If vCollection("PGR1").Total > 0 Then
                If vPeriodo.IsMesFin Then
                    ' At month end the base is the whole month's income: the month-to-date PGR1
                    ' plus this period's PGR1, or 0 when the period has no days.
                    vSueldoCorregido = IIf(vSDI_Mes > 0, vAcumula31("PGR1").AcumuladoMensual + vCollection("PGR1").Total, 0)
                Else
                    ' Mid-month, income is projected to a full month, e.g. (0 + 4500)/15×30.4 =
                    ' 9120. IIf evaluates both arguments, so with zero days the division still
                    ' runs and yields infinity or NaN for Double before 0 is chosen.
                    vSueldoCorregido = IIf(vSDI_Mes > 0, (vTrabajador.PGR1_anterior + vCollection("PGR1").Total) / vSDI_Mes * vDiasProyeccion, 0)
                End If

                ' A captured PGR1 replaces both the concept total and the tax base directly, with
                ' no projection.
                If vCollection("PGR1").Cap1 <> 0 Then
                    vCollection("PGR1").Total = vCollection("PGR1").Cap1
                    vSueldoCorregido = vCollection("PGR1").Total
                ElseIf vCollection("PGR1").Cap2 <> 0 Then
                    vCollection("PGR1").Total = vCollection("PGR1").Cap2
                    vSueldoCorregido = vCollection("PGR1").Total
                ElseIf vCollection("PGR1").Cap3 <> 0 Then
                    vCollection("PGR1").Total = vCollection("PGR1").Cap3
                    vSueldoCorregido = vCollection("PGR1").Total
                End If

                vISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vSueldoCorregido)
                vSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vSueldoCorregido)
                vCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vSueldoCorregido)

                vISPT_ = vISPT.LimiteInferior
                vISPT_CF = vISPT.CuotaFija
                vPorcentaje = vISPT.Excedente / 100

                ' Standard bracket formula: (base - lower limit) × marginal percent + fixed fee;
                ' e.g. base 9120, lower limit 8000, 10% and fee 500 give 612.
                vImporteISPT = (vSueldoCorregido - vISPT_) * vPorcentaje + vISPT_CF

                ' At month end the tax already recorded this month is subtracted; mid-month the
                ' projected monthly tax is scaled back to this period's days, e.g. 612/30.4×15 ≈
                ' 301.97.
                If vPeriodo.IsMesFin Then
                    vImporteISPT -= vAcumula31("IMP1").AcumuladoMensual
                Else
                    vImporteISPT = vImporteISPT / vDiasProyeccion * vSDI_Mes
                End If
                'fin: corrección proporcional para Trabajadores de fecha de ingreso posterior a 01
                vCollection("IMP1").Total = vImporteISPT
                'Calculo Impuesto sin subsidio

                '--------------Para Forzar en Nomina ------------------------
                If vCollection("IMP1").Capturado Then
                    ' Only Cap1 is used to force IMP1; a captured entry with Cap1 zero forces 0.
                    vCollection("IMP1").Total = vCollection("IMP1").Cap1
                End If


                vCollection("SUBS").Total = 0
                ' The credit is the fixed amount of the bracket found in the 115 table. At month
                ' end the month's earlier credit is subtracted, then the result is scaled by
                ' period days; mid-month it is scaled by projection days.
                vImpCred = vCRED.CuotaFija

                If vPeriodo.IsMesFin Then
                    vImpCred -= vAcumula31("CRED").AcumuladoMensual
                    vImpCred = vImpCred / vPeriodo.Dias * vSDI_Mes
                Else
                    vImpCred = vImpCred / vDiasProyeccion * vSDI_Mes
                End If

                vCollection("CRED").Total = vImpCred

                '--------------Para Forzar en Nomina ------------------------

                If vCollection("CRED").Capturado Then
                    vCollection("CRED").Total = vCollection("CRED").Cap1
                End If
            Else
                ' With no positive income, all three amounts are cleared so no tax or credit
                ' carries over.
                vCollection("IMP1").Total = 0
                vCollection("SUBS").Total = 0
                vCollection("CRED").Total = 0
            End If


            ' Net tax minus credit is split as in the table-based method, and a net of exactly
            ' zero again leaves 51 and 51A unchanged.
            vImpuestoSubsidioNetoMes = vCollection("IMP1").Total - vCollection("CRED").Total

            If vImpuestoSubsidioNetoMes > 0 Then
                vCollection("51").Total = vImpuestoSubsidioNetoMes
                vCollection("51A").Total = 0
            ElseIf vImpuestoSubsidioNetoMes < 0 Then
                vCollection("51").Total = 0
                vCollection("51A").Total = vImpuestoSubsidioNetoMes
            End If

            ' Unlike the table-based method, only Cap1 is used for forcing; 51A is checked last,
            ' so it wins when both are captured.
            If vCollection("51").Capturado Then
                vCollection("51").Total = vCollection("51").Cap1
                vCollection("51A").Total = 0
            End If
            If vCollection("51A").Capturado Then
                vCollection("51").Total = 0
                vCollection("51A").Total = vCollection("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + vTrabajador.Clave.Trim + "): " + ex.Message)

        End Try
    End Function

End Class
End Namespace
