' Computes one worker's payroll concepts for one period by reading and writing entries of the
' shared concept collection, keyed by code. The routines cover a salary-based contribution with a
' cap, two refunds taken from balances and their combined total, vouchers, a disability amount, an
' adjustment, and a bracket-table tax netted against a credit, in two variants. Routines depend on
' one another through that collection: p_50 adds into PGR1, which the tax routines read; d_53
' mirrors 45; and 44Z takes over 44, 44A and 28, so they must run in that order. Captured values
' take priority over computed ones, usually Cap1, then Cap2, then Cap3. Exceptions are shown in a
' message box and not rethrown, so a failed routine can leave the collection partly updated.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_PRIRERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 42 to either a captured amount or SueldoDiario × net paid days × a factor
    ''' chosen by worker type. The computed amount is capped by PrestAntig. Returns nothing; the
    ''' result lives only in Conceptos("42").Total.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object

        Dim DiasFalta As Integer
        Dim DiasPagados As Double
        Dim DiasVacc As Double

        Dim Salario As Double

        Dim Importe As Double
        Dim Fondo As Double

        Dim PrestAntig As Double

        Dim pr_DiasPagados As Double
        Dim pr_DiasInactivo As Double

        Try
            'Elementos comunes en todos los procedimientos de Cálculo
            Dim Trabajador = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The minimum wage from gPARAMS02 is the base of the PrestAntig cap computed below.
            Salario = gPARAMS02.SalarioMinimoZona

            'Dias Vacaciones
            DiasVacc = Conceptos("DVAC").Total

            ' Under MOD_CALCULO "F", vacation days are left out of the cap's day count.
            If MOD_CALCULO = "F" Then
                DiasVacc = 0
            End If

            ' The ×30 here and the /30 on the next line cancel, so the cap is Salario × 1.3 per
            ' day. For example, Salario 100 gives 3900/30 = 130 per day, and 15 days give 1950.
            PrestAntig = Salario * 30 * 10 * 0.13
            PrestAntig = (PrestAntig / 30) * (Conceptos("DNOM").Total + DiasVacc + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DIASO").Total)

            DiasFalta = PERIODO.Dias

            ' When the amount is captured, Cap1 is taken as is, or 0 when Cap1 is 0. The
            ' PrestAntig cap is never applied in this branch.
            If mCONCEPTOS("42").Capturado = True Then

                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    Importe = mCONCEPTOS("42").Total
                Else
                    Importe = 0
                    mCONCEPTOS("42").Total = Importe
                End If


                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    Importe = 0
                    mCONCEPTOS("42").Cap1 = Importe
                    mCONCEPTOS("42").Cap2 = Importe
                    mCONCEPTOS("42").Cap3 = Importe
                    mCONCEPTOS("42").Total = Importe
                    mCONCEPTOS("42").Capturado = False
                End If
            Else

                ' The lists must hold keys wrapped in commas, such as ",A1,B2,", because the
                ' search text is ",key,". A nonzero InStr position exits at once, leaving concept
                ' 42 untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & Trabajador.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & Trabajador.ClavePuesto.Trim & ",") Then Exit Function

                '===========================Fondo de Ahorro

                DiasPagados = Conceptos("DVIG").Total + DiasVacc + Conceptos("SEPD").Total + Conceptos("DPEND").Total

                pr_DiasPagados = DiasVacc + Conceptos("DIASC").Total + Conceptos("DPEND").Total + Conceptos("SEPD").Total


                pr_DiasInactivo = Conceptos("DAUS").Total - Conceptos("DIASO").Total
                ' Example: DVIG 15, DAUS 2, others 0 gives 15 + 0 − (2 − 0) = 13 days.
                DiasPagados = Conceptos("DVIG").Total + pr_DiasPagados - pr_DiasInactivo


                ' More absences than paid days would otherwise produce a negative contribution.
                If DiasPagados <= 0 Then
                    DiasPagados = 0
                End If

                ' Only the first character of the trimmed TipoTrabajador is compared, so any type
                ' starting with "S" uses FondoAhorroSp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Fondo = gPARAMS02.FondoAhorroSp
                Else
                    Fondo = gPARAMS02.FondoAhorroCp
                End If

                ' Example: SueldoDiario 200 × 13 days × factor 0.1 gives 260, before the cap.
                Importe = Trabajador.SueldoDiario * DiasPagados * Fondo
                Conceptos("42").Cap1 = DiasPagados

                Conceptos("42").Total = Importe

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    Importe = 0
                    mCONCEPTOS("42").Cap1 = Importe
                    mCONCEPTOS("42").Cap2 = Importe
                    mCONCEPTOS("42").Cap3 = Importe
                    mCONCEPTOS("42").Total = Importe
                    mCONCEPTOS("42").Capturado = False
                End If

                If Importe > PrestAntig Then
                    Importe = PrestAntig
                End If
            End If


            Conceptos("42").Total = Importe

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Sets concept 44 from the first nonzero capture, or else from the "54" balance. Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            'Elementos comunes en todos los procedimientos de Cálculo
            'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("44")

            If Concepto.Capturado = True Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If

            Else
                ' When no "54" balance exists, Total keeps whatever value it already had.
                If Not mSALDOS("54") Is Nothing Then
                    Concepto.Total = mSALDOS("54").Saldo
                End If

            End If

            Concepto.Exento = 0
            Concepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same logic as p_44, applied to concept 44A and the "54A" balance.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            'Elementos comunes en todos los procedimientos de Cálculo
            'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("44A")

            If Concepto.Capturado = True Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If

            Else
                If Not mSALDOS("54A") Is Nothing Then
                    Concepto.Total = mSALDOS("54A").Saldo
                End If

            End If

            Concepto.Exento = 0
            Concepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then zeroes the three sources. It must therefore run
    ''' after the routines that set them.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim conceptos = mCONCEPTOS

            ' If 44Z is captured but all three caps are 0, Total is left unchanged. There is no
            ' else branch here, unlike p_44.
            If conceptos("44Z").Capturado Then

                If conceptos("44Z").Cap1 <> 0 Then
                    conceptos("44Z").Total = conceptos("44Z").Cap1
                ElseIf conceptos("44Z").Cap2 <> 0 Then
                    conceptos("44Z").Total = conceptos("44Z").Cap2
                ElseIf conceptos("44Z").Cap3 <> 0 Then
                    conceptos("44Z").Total = conceptos("44Z").Cap3
                End If

            Else
                conceptos("44Z").Total = conceptos("44").Total + conceptos("44A").Total + conceptos("28").Total
            End If


            ' Zeroed so the amounts appear only under 44Z and are not counted twice. This happens
            ' even when 44Z was captured.
            conceptos("44").Total = 0
            conceptos("44A").Total = 0
            conceptos("28").Total = 0

            conceptos("44Z").Exento = 0
            conceptos("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45 to a captured Cap1, or to SueldoDiario × paid days × ValesDespensaSp for
    ''' category "S" workers only. Both cases are capped by UMIBruto × (15 + DPEND).
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Elementos comunes en todos los procedimientos de Cálculo
        Dim Trabajador = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim DiasPagados As Double
        Dim DiasAcumMes As Double

        Dim Limit38pcto As Double

        Dim DiasMes As Integer

        Dim UMIBruto As Double
        Dim ImporteVales As Double
        Dim LimMaxDes As Double

        Try


            'llegan datos del mTRABAjador
            ' del periodo
            ' del conjunto de conceptos

            DiasPagados = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
            ' Absences net of DIASO are subtracted, as in p_42.
            DiasPagados = DiasPagados - (Conceptos("DAUS").Total - Conceptos("DIASO").Total)

            'Empleados recien ingresados(fecha ingreso debe ser mayor o igual que la fecha inicial del Periodo y menor o igual que la fecha de fin de período)
            If Trabajador.FechaIngreso >= PERIODO.FechaInicial And Trabajador.FechaIngreso <= PERIODO.FechaFinal Then
                ' A worker hired within the period replaces the computed days with an inclusive
                ' count. For example, hired on the 10th with a period ending on the 15th gives 5 +
                ' 1 = 6 days.
                DiasPagados = DateDiff(DateInterval.Day, Trabajador.FechaIngreso, PERIODO.FechaFinal) + 1
            End If

            DiasAcumMes = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
            DiasAcumMes = DiasAcumMes - (mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual)

            Dim DiasAcum_Dias As Double
            DiasAcum_Dias = DiasPagados + DiasAcumMes

            DiasMes = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' IIf evaluates both parameters, so both must be readable. Any value other than
            ' exactly "SI" selects SalarioMinimoDf.
            UMIBruto = IIf(Trabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Example: UMIBruto 100 and DPEND 0 give a cap of 1500.
            Limit38pcto = UMIBruto * (15 + Conceptos("DPEND").Total)
            ImporteVales = 0

            'CATEGORIA

            If mCONCEPTOS("45").Capturado = True Then
                If mCONCEPTOS("45").Cap1 <> 0 Then
                    ImporteVales = mCONCEPTOS("45").Cap1
                Else
                    ImporteVales = 0
                End If
            Else
                ' Workers whose category is not "S" get 0 unless the amount was captured.
                If Trabajador.CategoriaFactor.Trim = "S" Then
                    LimMaxDes = gPARAMS02.ValesDespensaSp
                    ImporteVales = Trabajador.SueldoDiario * DiasPagados * LimMaxDes
                End If
            End If

            ' The cap also limits captured amounts.
            If ImporteVales > Limit38pcto Then
                ImporteVales = Limit38pcto
            End If
            mCONCEPTOS("45").Total = ImporteVales

        Catch ex As Exception
            ' Trabajador is declared outside the Try, so the catch block can name the worker.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 46 only when Subsidio_Incap is nonzero. Its value also decides whether the
    ''' amount is taxable or exempt.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim Conceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR


            If gPARAMS02.Subsidio_Incap <> 0 Then


                ' Cap1 is days paid at 40% of the daily salary; for example, 200 × 0.4 × 3 = 240.
                ' Cap2 is days at full salary, and Cap3 is a fixed amount. If all are 0, Total
                ' keeps its prior value.
                If Conceptos("46").Cap1 <> 0 Then
                    Conceptos("46").Total = Trabajador.SueldoDiario * 0.4 * Conceptos("46").Cap1
                ElseIf Conceptos("46").Cap2 <> 0 Then
                    Conceptos("46").Total = Trabajador.SueldoDiario * Conceptos("46").Cap2
                ElseIf Conceptos("46").Cap3 <> 0 Then
                    Conceptos("46").Total = Conceptos("46").Cap3
                End If
                ' A setting of 1 makes the whole amount Gravado. Any other nonzero setting makes
                ' it all Exento.
                Conceptos("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, Conceptos("46").Total)
                Conceptos("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, Conceptos("46").Total, 0)
            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the first nonzero cap as concept 50 and adds it into PGR1. It must therefore run
    ''' before d_51_ISPT_ or d_51_ISPT_Proyecta read PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'Identificacion del Procedimiento de Cálculo
        'p_50_AJUSTE_SUELDOS_NETOS_ (3FE)
        Try
            Dim Conceptos = mCONCEPTOS
            If Conceptos("50").Cap1 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap1
            ElseIf Conceptos("50").Cap2 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap2
            ElseIf Conceptos("50").Cap3 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap3
            End If

            ' This is an accumulation, not an assignment, so running the routine twice in one
            ' calculation adds the amount twice.
            Conceptos("PGR1").Total += Conceptos("50").Total
            Conceptos("50").Exento = 0
            Conceptos("50").Gravado = Conceptos("50").Total - Conceptos("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keeps 53 and 45 equal. A captured 53 overrides 45 with its Cap1; otherwise 53 copies 45, so
    ''' p_45 must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            'Elementos comunes en todos los procedimientos de Cálculo

            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If Conceptos("53").Capturado = True Then
                Conceptos("53").Total = Conceptos("53").Cap1
                Conceptos("45").Total = Conceptos("53").Cap1
            Else
                Conceptos("53").Total = Conceptos("45").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the tax for the period from a monthly base: the month-end accumulated base, or a
    ''' projection of the period's PGR1. The bracket tax and the credit are prorated or reduced by
    ''' amounts already accumulated, and the net goes to 51 when positive or 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO

        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

        Dim DiasAcumMes As Double

        Dim TotalDias As Double

        Dim LimInferior As Double
        Dim CuotaFija As Double
        Dim ImpTemp As Double
        Dim DiasProyecta As Double

        Dim TablaImpuestosEelegida As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestosSUB As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestosCRED As CLS_TABLAS_IMPUESTOS

        Dim pr_sueldo As Double

        Dim ISR_Subsidio As Double

        Dim pTASA As Double

        Dim pr_DiasPagados As Double

        Try
            'Elementos comunes en todos los procedimientos de Cálculo
            Conceptos = mCONCEPTOS

            ' Proyección de Pago

            DiasProyecta = gPARAMS02.DiasProyecta

            ' Unlike p_42 and p_45, DAUS is subtracted in full here, without adding back DIASO.
            pr_DiasPagados = Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("DIASC").Total
            pr_DiasPagados = pr_DiasPagados - Conceptos("DAUS").Total

            DiasAcumMes = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
            DiasAcumMes = DiasAcumMes - mANUALES("DAUS").AcumuladoMensual
            TotalDias = pr_DiasPagados + DiasAcumMes


            If Conceptos("PGR1").Total > 0 Then

                If PERIODO.IsMesFin = True Then

                    ' IIf evaluates the projection branch even when days are 0. With Double,
                    ' division by zero gives no exception, and 0 is selected.
                    pr_sueldo = IIf(pr_DiasPagados > 0, (mANUALES("PGR1").AcumuladoMensual + Conceptos("PGR1").Total), 0)

                Else
                    ' Example: PGR1_anterior 0, PGR1 3000, 15 days and DiasProyecta 30 give
                    ' 3000/15 × 30 = 6000.
                    pr_sueldo = IIf(pr_DiasPagados > 0, (((Trabajador.PGR1_anterior + Conceptos("PGR1").Total) / (pr_DiasPagados)) * DiasProyecta), 0)
                End If


                'ISR

                If Conceptos("PGR1").Cap1 <> 0 Then
                    ' Any nonzero cap replaces both PGR1 and the base, skipping the projection.
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                    pr_sueldo = Conceptos("PGR1").Total
                ElseIf Conceptos("PGR1").Cap2 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                    pr_sueldo = Conceptos("PGR1").Total
                ElseIf Conceptos("PGR1").Cap3 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                    pr_sueldo = Conceptos("PGR1").Total
                End If

                TablaImpuestosEelegida = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pr_sueldo)
                TablaImpuestosSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pr_sueldo)
                TablaImpuestosCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pr_sueldo)

                LimInferior = TablaImpuestosEelegida.LimiteInferior
                CuotaFija = TablaImpuestosEelegida.CuotaFija
                pTASA = TablaImpuestosEelegida.Excedente / 100
                ' Example: base 6000, LimiteInferior 5000, Excedente 10 and CuotaFija 300 give
                ' 1000 × 0.10 + 300 = 400.
                ImpTemp = (pr_sueldo - LimInferior) * pTASA + CuotaFija
                If PERIODO.IsMesFin = True Then
                    ImpTemp = ImpTemp - mANUALES("IMP1").AcumuladoMensual
                Else
                    ' Off month-end, the monthly tax is prorated to the period's days; for
                    ' example, 400/30 × 15 = 200.
                    ImpTemp = (ImpTemp / DiasProyecta) * pr_DiasPagados
                End If


                Conceptos("IMP1").Total = ImpTemp
                If Conceptos("IMP1").Capturado = True Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                End If

                Conceptos("SUBS").Total = 0
                ImpTemp = TablaImpuestosCRED.CuotaFija
                ' At month-end, the credit already accumulated is removed before prorating by
                ' PERIODO.Dias. Off month-end, DiasProyecta is used instead.
                If PERIODO.IsMesFin = True Then
                    ImpTemp -= mANUALES("CRED").AcumuladoMensual
                    ImpTemp = (ImpTemp / PERIODO.Dias) * pr_DiasPagados
                Else
                    ImpTemp = (ImpTemp / DiasProyecta) * pr_DiasPagados
                End If
                Conceptos("CRED").Total = ImpTemp
                If Conceptos("CRED").Capturado = True Then
                    Conceptos("CRED").Total = Conceptos("CRED").Cap1
                End If
            Else

                Conceptos("IMP1").Total = 0
                Conceptos("SUBS").Total = 0
                Conceptos("CRED").Total = 0

            End If
            ISR_Subsidio = Conceptos("IMP1").Total - Conceptos("CRED").Total
            ' When the net is exactly 0, neither 51 nor 51A is written, so both keep their
            ' previous values.
            If ISR_Subsidio > 0 Then
                Conceptos("51").Total = ISR_Subsidio
                Conceptos("51A").Total = 0
            ElseIf ISR_Subsidio < 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = ISR_Subsidio
            End If

            If Conceptos("51").Capturado = True Then
                Conceptos("51").Total = Conceptos("51").Cap1
                Conceptos("51A").Total = 0
            End If

            ' Checked after 51, so if both are captured, 51A wins and 51 ends at 0.
            If Conceptos("51A").Capturado = True Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = Conceptos("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Projects PGR1 over the periods left in the month and adds what has already accumulated. The
    ''' tax and credit are then spread evenly over those remaining periods before netting into 51 or
    ''' 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES

        'Elementos comunes en todos los procedimientos de Cálculo
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

        Dim ImporteAcumDias As Double

        Dim LimInferior As Double
        Dim CuotaFija As Double
        Dim ImpTemp As Double

        Dim TablaImpuestosIMP As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestosCRED As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestosSUB As CLS_TABLAS_IMPUESTOS

        Dim Importe As Double
        Dim ISR_CASUADO As Double
        Dim Pendientes As Integer

        Try
            Conceptos = mCONCEPTOS

            ' Example: with 2 periods in the month and the current one being 1, there are 2 − 1 +
            ' 1 = 2 periods left.
            Pendientes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If Pendientes <= 0 Then Pendientes = 1 'para los casos de fin de año

            If Conceptos("PGR1").Capturado = True Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                ImporteAcumDias = Conceptos("PGR1").Total
            Else
                ' Example: PGR1 3000 × 2 periods + 0 accumulated gives a monthly base of 6000. A
                ' captured PGR1 is used directly as the monthly base.
                ImporteAcumDias = (Conceptos("PGR1").Total * Pendientes) + Manuales("PGR1").AcumuladoMensual
            End If
            If Conceptos("PGR1").Total > 0 Then 'no se calculan isr y subsidio si no hay sueldo o percepciones gravadas
                TablaImpuestosIMP = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteAcumDias)
                TablaImpuestosSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteAcumDias)
                TablaImpuestosCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteAcumDias)

                'Calcular los impuestos Imp1 Cred, Subs
                If Conceptos("IMP1").Capturado = True Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                Else
                    LimInferior = TablaImpuestosIMP.LimiteInferior
                    CuotaFija = TablaImpuestosIMP.CuotaFija
                    Dim lTasa = TablaImpuestosIMP.Excedente / 100
                    ImpTemp = (ImporteAcumDias - LimInferior) * lTasa + CuotaFija
                    Conceptos("IMP1").Total = ImpTemp - Manuales("IMP1").AcumuladoMensual
                End If

                If Conceptos("CRED").Capturado = True Then
                    Conceptos("CRED").Total = Conceptos("CRED").Cap1
                Else
                    Importe = TablaImpuestosCRED.CuotaFija
                    Conceptos("CRED").Total = Importe - Manuales("CRED").AcumuladoMensual
                End If
                ' A captured IMP1 or CRED is also divided by Pendientes, so captures here are
                ' monthly amounts.
                Conceptos("IMP1").Total = Conceptos("IMP1").Total / Pendientes
                Conceptos("CRED").Total = Conceptos("CRED").Total / Pendientes
            Else
                Conceptos("IMP1").Total = 0
                Conceptos("CRED").Total = 0
                Conceptos("SUBS").Total = 0
            End If
            ISR_CASUADO = Conceptos("IMP1").Total - Conceptos("CRED").Total

            If ISR_CASUADO > 0 Then
                Conceptos("51").Total = ISR_CASUADO
                Conceptos("51A").Total = 0
            ElseIf ISR_CASUADO < 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = ISR_CASUADO
            End If

            ' If 51 is captured with all caps 0, 51 keeps its netted value, but 51A is still
            ' cleared.
            If Conceptos("51").Capturado = True Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
                Conceptos("51A").Total = 0
            End If

            If Conceptos("51A").Capturado = True Then
                If Conceptos("51A").Cap1 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap1
                ElseIf Conceptos("51A").Cap2 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap2
                ElseIf Conceptos("51A").Cap3 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap3
                End If
                Conceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


End Class
