' Computes a worker's income-tax withholding for one payroll period, and each routine writes its
' results back into the concept collection passed in. Most variants turn the PGR1 concept into a
' monthly income, either by projecting the period's pay over a month, by adding prior or manual
' month-to-date amounts, or both. They read bracket rows from tables 113, 114 and 115 and compute
' tax as the income minus the lower limit, times the rate, plus the fixed fee. They then store
' IMP1, CRED and sometimes SUBS and SUBN, and split the net into 51 when positive or 51A when
' negative. Captured Cap values override computed totals, and errors are shown in a message box
' instead of being rethrown.
#Region "Imports"

Imports System
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS.Tablas
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS.COLECTIVOS.CUATROCIENTOS
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS.COLECTIVOS.NOVECIENTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.DATOS.Globales

#End Region
Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

#Region "Imp Retenciones SPT"

    'Calculo del Impuesto Sobre la Renta
    Public Overridable Function d_51_ISPT_ANTERIOR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Results are written into CONCEPTOS items rather than returned; the function has no
        ' Return, so callers get Nothing. TRABAJADOR is declared outside Try so the Catch can use
        ' the worker's Clave in its message.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO

            Dim N_IMSSc, N_ISRc, N_SuelDiariocc As Double
            Dim Diferencia, Factor As Double
            Dim ingresoMensual, impuestoMensual, subsidioMensual, impuestocalculado As Double

            Dim ExcedenteImp, LimiteImp As Double
            Dim CuotaFijaImp, CuotaFijaSub As Double
            Dim CreditoSueldoMensual As Double
            Dim TablaImpCalculo As CLS_TABLAS_IMPUESTOS

            Dim DiasProyectap, DiasProyectac As Double

            ' DiasProyectap is the month length read from the global parameters; every prorating
            ' step below divides by it and multiplies by worked days.
            DiasProyectap = gPARAMS02.DiasProyecta

            ' Days worked in this period are the DVIG, DVAC and DPEND totals. When they sum to 0,
            ' the projected income below is set to 0 instead of being divided.
            N_SuelDiariocc = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total


            ' Days already paid earlier in the month come from the worker's _anterior fields. They
            ' are added to this period's days only for the SUBS and SUBN projection outside the
            ' month's opening period.
            DiasProyectac = TRABAJADOR.DVIG_anterior + TRABAJADOR.DIAS_anterior + TRABAJADOR.DPEND_anterior


            ' Outside the month's opening period, income is this period's PGR1 plus the PGR1
            ' already paid. In the opening period it is projected to a month: PGR1 of 1500 over 7
            ' days with DiasProyecta 30 gives 1500 / 7 * 30 = 6428.57.
            If Not PERIODO.IsMesInicio Then
                ingresoMensual = CONCEPTOS("PGR1").Total + TRABAJADOR.PGR1_anterior
            Else
                If N_SuelDiariocc > 0 Then
                    ingresoMensual = (CONCEPTOS("PGR1").Total / N_SuelDiariocc) * DiasProyectap
                Else
                    ingresoMensual = 0
                End If
            End If

            ' A nonzero captured PGR1 replaces the period total, and income is then always
            ' recomputed as a projection, even outside the opening period. The PGR1_anterior
            ' accumulation used above is therefore discarded.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                ingresoMensual = IIf(N_SuelDiariocc > 0, CONCEPTOS("PGR1").Total / N_SuelDiariocc * DiasProyectap, 0)
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                ingresoMensual = IIf(N_SuelDiariocc > 0, CONCEPTOS("PGR1").Total / N_SuelDiariocc * DiasProyectap, 0)
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                ingresoMensual = IIf(N_SuelDiariocc > 0, CONCEPTOS("PGR1").Total / N_SuelDiariocc * DiasProyectap, 0)
            End If

            'Obtenemos la tabla de impuestos
            TablaImpCalculo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoMensual)
            ' The same projected income selects the subsidio row from table 114 and the credit row
            ' from table 115 used further down.
            Dim TablaSubsidio114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoMensual)
            Dim TablaCredito115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoMensual)

            LimiteImp = TablaImpCalculo.LimiteInferior
            CuotaFijaImp = TablaImpCalculo.CuotaFija
            ' Excedente is stored as a percentage, so 10 becomes 0.10. As an example, income 10000
            ' with lower limit 8000, Excedente 10 and fixed fee 500 gives a tax of (2000 * 0.10) +
            ' 500 = 700.
            ExcedenteImp = (TablaImpCalculo.Excedente / 100) 'Porcentaje excedente

            'Segun el Limite inferior, cuota fija y el excedente obtenemos el Impuesto
            impuestocalculado = ((ingresoMensual - LimiteImp) * ExcedenteImp) + CuotaFijaImp


            ' In the opening period the monthly tax is prorated to this period's days: 700 / 30 *
            ' 7 = 163.33. In later periods the IMP1 already withheld is subtracted, so the month's
            ' withholdings add up to the full monthly tax.
            If PERIODO.IsMesInicio Then
                CONCEPTOS("IMP1").Total = (impuestocalculado / DiasProyectap) * N_SuelDiariocc
            Else
                CONCEPTOS("IMP1").Total = impuestocalculado - TRABAJADOR.IMP1_anterior
            End If


            ' Captured IMP1 values apply only when the concept is flagged Capturado; the first
            ' nonzero value among Cap1, Cap2 and Cap3 wins.
            If CONCEPTOS("IMP1").Capturado Then

                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            Dim LimiteSub As Double = TablaSubsidio114.LimiteInferior 'Límite inferior subsidio
            CuotaFijaSub = TablaSubsidio114.CuotaFija 'Cuota fija subsidio
            Dim ExcedenteSub As Double = TablaSubsidio114.Excedente / 100 'Porcentaje excedente subsidio

            ' The subsidio multiplies the tax rate by the subsidio rate, adds the subsidio fixed
            ' fee and scales the result by the global FactorSubcidio. SUBN below holds the same
            ' amount without the factor minus subsidioMensual, which is the share the factor
            ' removes.
            subsidioMensual = (((ingresoMensual - LimiteSub) * ExcedenteImp * ExcedenteSub) + CuotaFijaSub) * gPARAMS02.FactorSubcidio

            If PERIODO.IsMesInicio Then
                CONCEPTOS("SUBS").Total = (subsidioMensual / DiasProyectap) * N_SuelDiariocc
                CONCEPTOS("SUBN").Total = (((((ingresoMensual - LimiteSub) * ExcedenteImp * ExcedenteSub) + CuotaFijaSub) - subsidioMensual) / DiasProyectap) * N_SuelDiariocc
            Else
                ' Outside the opening period, SUBS is projected over all days in the month so far
                ' and reduced by SUBS_anterior. SUBN is projected the same way but is not reduced.
                CONCEPTOS("SUBS").Total = (subsidioMensual / DiasProyectap) * (N_SuelDiariocc + DiasProyectac) - TRABAJADOR.SUBS_anterior
                CONCEPTOS("SUBN").Total = (((((ingresoMensual - LimiteSub) * ExcedenteImp * ExcedenteSub) + CuotaFijaSub) - subsidioMensual) / DiasProyectap) * (N_SuelDiariocc + DiasProyectac)
            End If

            ' SUBS is forced to zero after the branch above, so only SUBN keeps a subsidio result
            ' and the difference below is IMP1 minus CRED alone.
            CONCEPTOS("SUBS").Total = 0

            'Obtenemos Credito al Salario
            CreditoSueldoMensual = TablaCredito115.CuotaFija
            ' The credit follows the same split as IMP1. It is prorated to this period's days in
            ' the opening period; otherwise it is the table amount minus CRED_anterior.
            If PERIODO.IsMesInicio Then
                CONCEPTOS("CRED").Total = (CreditoSueldoMensual / DiasProyectap) * N_SuelDiariocc
            Else
                CONCEPTOS("CRED").Total = CreditoSueldoMensual - TRABAJADOR.CRED_anterior
            End If

            ' Captured CRED values apply whenever they are nonzero, without checking Capturado.
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            'Si el subsidio al empleo es mayor que el ISR
            Diferencia = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

            ' A Diferencia of exactly zero takes the Else branch, so both 51 and 51A end at zero.
            ' A negative value is stored as a negative 51A.
            If Diferencia > 0 Then
                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Diferencia
            End If

            ' 51 takes captured values only when it is Capturado, while 51A below takes any
            ' nonzero Cap regardless of the flag. Neither block clears the other concept, so both
            ' can end nonzero.
            If CONCEPTOS("51").Capturado Then

                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If

            End If

            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' The exception is reported and swallowed. Concepts written before the failure keep
            ' their new totals, and later ones keep their old ones.
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates tax and credit to CLS_IMPUESTOS, using the table named by the period's Tabla_Ispt
    ''' and the unprojected PGR1 total, then splits the net into 51 or 51A. When PGR1 is zero or
    ''' less, IMP1 and CRED are both set to 0 and the difference is zero.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------
        'Calcula ISR Segun Tabla SAT
        '---------------------------------------------------------

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO

            Dim Base, ImpuestoMensual, SubsidioMensual, Diferencia As Double


            Base = CONCEPTOS("PGR1").Total

            ImpuestoMensual = 0
            SubsidioMensual = 0

            If (Base > 0) Then
                ImpuestoMensual = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Base)
                SubsidioMensual = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Base)
            End If

            CONCEPTOS("IMP1").Total = ImpuestoMensual

            CONCEPTOS("CRED").Total = SubsidioMensual

            'NETO
            Diferencia = (CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total)


            ' A zero difference matches neither branch, so 51 and 51A keep whatever totals they
            ' had before this call.
            If Diferencia > 0 Then
                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0
            ElseIf Diferencia < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Diferencia
            End If

            ' A captured 51 clears 51A and a captured 51A clears 51. When both are Capturado the
            ' 51A block runs last, so 51 ends at 0.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51A").Total = 0
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Month-to-date variant in which MANUALES supplies what was already paid this month through
    ''' AcumuladoMensual. Income, tax and credit are computed for the month so far, and the amounts
    ''' already withheld or granted are subtracted. The closing period (IsMesFin) uses actual
    ''' totals, while earlier periods project them to a full month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mMANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO
            Dim MANUALES As CLS_COLLECTION_CONCEPTOS : MANUALES = mMANUALES

            Dim N_IMSSc, N_ISRc, N_SuelDiariocc, N_SuelDiarioMan As Double
            Dim Diferencia, Factor As Double
            Dim ingresoMensual, impuestoMensual, subsidioMensual, impuestocalculado As Double

            Dim ExcedenteImp, LimiteImp As Double
            Dim CuotaFijaImp, CuotaFijaSub As Double

            Dim TablaImpCalculo As CLS_TABLAS_IMPUESTOS

            Dim ImpTotal, Impuesto As Double
            Dim DiasProyectap, DiasProyectam, DiasProyectat As Double

            Dim CreditoSueldoMensual As Double

            DiasProyectap = gPARAMS02.DiasProyecta

            ' This period's days also count DIASC and SEPD. DiasProyectam adds the month's
            ' accumulated DVIG, DPEND and DVAC to give the days covered so far.
            N_SuelDiariocc = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("SEPD").Total

            N_SuelDiarioMan = MANUALES("DVIG").AcumuladoMensual + MANUALES("DPEND").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual
            DiasProyectam = N_SuelDiariocc + N_SuelDiarioMan

            ' When PGR1 is zero or less, the Else branch zeroes IMP1, SUBS and CRED, so Diferencia
            ' is 0 and 51 and 51A are not recomputed from it.
            If CONCEPTOS("PGR1").Total > 0 Then

                'PGR1
                If PERIODO.IsMesFin Then 'CLOSE
                    ' At close, income is the actual month total. Before close, month-to-date pay
                    ' is spread over the days so far and projected to DiasProyectap: 3000
                    ' accumulated plus 1500 current over 14 days with DiasProyecta 30 gives 4500 /
                    ' 14 * 30 = 9642.86. IIf evaluates both branches, but Double division by zero
                    ' yields Infinity or NaN rather than an exception, and 0 is returned when no
                    ' days were worked in this period.
                    ingresoMensual = IIf(N_SuelDiariocc > 0, MANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total, 0)
                Else
                    ingresoMensual = IIf(N_SuelDiariocc > 0, ((MANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total) / DiasProyectam) * DiasProyectap, 0)
                End If

                'Si tiene un Valor Capturado
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    ' A captured PGR1 is taken as the monthly income itself, with no projection.
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    ingresoMensual = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    ingresoMensual = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    ingresoMensual = CONCEPTOS("PGR1").Total
                End If


                'Obtenemos la tabla de impuestos
                Dim TablaIsprB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoMensual)
                Dim TablaCreditoB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoMensual)
                Dim TablaSubsidioB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoMensual)

                LimiteImp = TablaIsprB.LimiteInferior
                CuotaFijaImp = TablaIsprB.CuotaFija
                ExcedenteImp = (TablaIsprB.Excedente / 100) 'Porcentaje excedente

                'Segun el Limite inferior, cuota fija y el excedente obtenemos el Impuesto
                impuestocalculado = ((ingresoMensual - LimiteImp) * ExcedenteImp) + CuotaFijaImp


                'IMPUESTO
                If PERIODO.IsMesFin Then 'Close
                    ' At close, the monthly tax minus the IMP1 already withheld leaves this
                    ' period's share. Before close, the monthly tax is first scaled to the days so
                    ' far: with tax 700, DiasProyecta 30 and 14 days, 700 / 30 * 14 = 326.67, and
                    ' subtracting 150 already withheld gives 176.67.
                    impuestocalculado = impuestocalculado - MANUALES("IMP1").AcumuladoMensual
                Else 'open
                    impuestocalculado = (impuestocalculado / DiasProyectap) * DiasProyectam
                    impuestocalculado = impuestocalculado - MANUALES("IMP1").AcumuladoMensual
                End If

                CONCEPTOS("IMP1").Total = impuestocalculado

                ' Captured IMP1 values replace the accumulation-adjusted tax only when IMP1 is
                ' Capturado.
                If CONCEPTOS("IMP1").Capturado Then

                    If CONCEPTOS("IMP1").Cap1 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                    End If
                End If

                ' SUBS is always zero in this method, so the net below depends only on IMP1 and
                ' CRED.
                CONCEPTOS("SUBS").Total = 0

                CreditoSueldoMensual = TablaSubsidioB.CuotaFija

                'CRED
                If Not PERIODO.IsMesFin Then
                    ' Before close, the fixed fee from table 115 is prorated to the days so far,
                    ' mirroring the tax.
                    CreditoSueldoMensual = (CreditoSueldoMensual / DiasProyectap) * DiasProyectam
                End If
                ' At close and before it, the credit already granted this month is subtracted.
                CreditoSueldoMensual = CreditoSueldoMensual - MANUALES("CRED").AcumuladoMensual

                CONCEPTOS("CRED").Total = CreditoSueldoMensual

                ' Captured CRED values apply whenever they are nonzero, without a Capturado check,
                ' and replace the accumulation-adjusted credit.
                If CONCEPTOS("CRED").Cap1 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                End If


            Else

                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("SUBS").Total = 0
                CONCEPTOS("CRED").Total = 0

            End If


            Diferencia = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

            If Diferencia > 0 Then
                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0
            ElseIf Diferencia < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Diferencia
            End If


            ' At close, a negative 51A is rescaled by the accumulated DVIG days plus this period's
            ' days over DiasProyectap: -300 / 30 * (21 + 7) = -280.
            If PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                CONCEPTOS("51A").Total = (CONCEPTOS("51A").Total / DiasProyectap) * (MANUALES("DVIG").AcumuladoMensual + N_SuelDiariocc)

                ' 51 is already 0 on the negative branch; this line keeps the two concepts
                ' exclusive after rescaling.
                If CONCEPTOS("51A").Total <> 0 Then CONCEPTOS("51").Total = 0
            End If

            ' Each captured concept clears the other, and a Capturado 51A wins when both are
            ' flagged because its block runs last.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51A").Total = 0

                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0

                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spreads the month's remaining tax evenly across the periods left. The current PGR1 is
    ''' assumed to repeat in each remaining period and is added to the MANUALES month-to-date pay.
    ''' Tax and credit, less what was already withheld or granted, are then divided by the number of
    ''' remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mMANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO
            Dim MANUALES As CLS_COLLECTION_CONCEPTOS : MANUALES = mMANUALES

            Dim N_IMSSc, N_ISRc, N_SuelDiariocc As Double
            Dim Diferencia, Factor As Double
            Dim ingresoMensual, impuestoMensual, subsidioMensual, impuestocalculado As Double

            Dim ExcedenteImp, LimiteImp As Double
            Dim CuotaFijaImp, CuotaFijaSub As Double
            Dim CreditoSueldoMensual As Double
            Dim TablaImpCalculo As CLS_TABLAS_IMPUESTOS

            Dim ImpTotal, Impuesto As Double

            Dim DiasProyectap As Integer

            ' Counts the remaining periods including the current one, so SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3. A value of zero or below is forced to 1, so the divisions
            ' further down never divide by zero.
            DiasProyectap = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

            If DiasProyectap <= 0 Then DiasProyectap = 1

            'PGR1
            If CONCEPTOS("PGR1").Capturado Then
                ' A Capturado PGR1 uses Cap1 only, even when Cap1 is zero, and is treated as the
                ' full monthly income without adding MANUALES.
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                ingresoMensual = CONCEPTOS("PGR1").Total
            Else
                ' Income is the period's PGR1 times the remaining periods plus pay accumulated
                ' this month: 1500 * 3 + 1500 = 6000.
                ingresoMensual = CONCEPTOS("PGR1").Total * DiasProyectap + MANUALES("PGR1").AcumuladoMensual
            End If

            ' This test reads PGR1 after the capture above, so a captured Cap1 of zero sends the
            ' method to the zeroing branch.
            If CONCEPTOS("PGR1").Total > 0 Then

                'Obtenemos la tabla de impuestos
                Dim TablaIsr113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoMensual)
                Dim TablaIsr114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoMensual)
                Dim TablaIsr115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoMensual)

                'IMPUESTO
                If CONCEPTOS("IMP1").Capturado Then
                    ' Captured IMP1 and CRED values also read Cap1 alone and skip the subtraction
                    ' of accumulated amounts, but they are still divided by the remaining periods
                    ' below.
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else

                    LimiteImp = TablaIsr113.LimiteInferior
                    CuotaFijaImp = TablaIsr113.CuotaFija
                    ExcedenteImp = (TablaIsr113.Excedente / 100) 'Porcentaje excedente

                    'Segun el Limite inferior, cuota fija y el excedente obtenemos el Impuesto
                    impuestocalculado = ((ingresoMensual - LimiteImp) * ExcedenteImp) + CuotaFijaImp


                    ' The month's remaining tax is the tax on the projected income minus the IMP1
                    ' already withheld, for example 700 - 200 = 500.
                    CONCEPTOS("IMP1").Total = impuestocalculado - MANUALES("IMP1").AcumuladoMensual
                End If

                'CREDITO

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    CreditoSueldoMensual = TablaIsr115.CuotaFija

                    CONCEPTOS("CRED").Total = CreditoSueldoMensual - MANUALES("CRED").AcumuladoMensual
                End If

                ' Dividing by the remaining periods gives this period's equal share, so 500 / 3 =
                ' 166.67. The credit is divided the same way.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / DiasProyectap
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / DiasProyectap

            Else

                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0

                ' SUBS is zeroed only in this branch; in the taxable branch it is left as it was,
                ' and it never enters the difference below.
                CONCEPTOS("SUBS").Total = 0

            End If

            Diferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ' A zero difference leaves 51 and 51A unchanged.
            If Diferencia > 0 Then
                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0
            ElseIf Diferencia < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Diferencia
            End If

            ' Each capture block applies the first nonzero Cap and then clears the other concept.
            ' When both are Capturado, 51A runs last and 51 ends at 0.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Projects the rest of the month from the worker's SueldoDiario instead of repeating PGR1, and
    ''' scales tax and credit by this period's worked days. Only the SEMANAL and QUINCENAL
    ''' categories produce a computed IMP1 or CRED. Negative net amounts are kept out of non-closing
    ''' periods and rescaled at close.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mMANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO
            Dim MANUALES As CLS_COLLECTION_CONCEPTOS : MANUALES = mMANUALES

            Dim N_IMSSc, N_ISRc As Double
            Dim Diferencia, Factor As Double
            Dim ingresoMensual, impuestoMensual, subsidioMensual, impuestocalculado As Double

            Dim ExcedenteImp, LimiteImp As Double
            Dim signoRes As Integer
            Dim CuotaFijaImp, CuotaFijaSub, CuotaFijaSubD As Double
            Dim CreditoSueldoMensual, CreditoSueldoMensualD As Double

            Dim TablaImpCalculo As CLS_TABLAS_IMPUESTOS

            Dim ImpTotal, Impuesto As Double
            Dim DiasProyectap As Double

            ' Counts the remaining periods including this one; the value is forced to at least 1
            ' below.
            DiasProyectap = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            Dim DiasPeriodo As Integer

            Dim SueldoDiarioM As Integer

            If DiasProyectap <= 0 Then DiasProyectap = 1

            ' Any category other than SEMANAL is given 15 days per period.
            DiasPeriodo = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            ' Before close, CuotaFijaSubD is the number of days in the periods after this one:
            ' SEMANAL with 4 periods and current period 2 gives 3 * 7 - 7 = 14. At close it is 0,
            ' so no future pay is projected.
            CuotaFijaSubD = IIf(PERIODO.IsMesFin, 0, DiasProyectap * DiasPeriodo)

            If CuotaFijaSubD > 0 Then
                'No es cierre
                CuotaFijaSubD = CuotaFijaSubD - DiasPeriodo
            End If

            ' CreditoSueldoMensualD counts the days from this period to month end, 21 in the same
            ' example, and is the divisor for the per-day share of remaining tax and credit. It is
            ' at least 7 whenever the period is not the close.
            CreditoSueldoMensualD = IIf(PERIODO.IsMesFin, 0, DiasProyectap * DiasPeriodo)

            ' SueldoDiarioM is the month's total days by period count (4 * 7 = 28) and is used
            ' only to rescale a negative 51A at close.
            SueldoDiarioM = PERIODO.SecuenciasMes * DiasPeriodo


            Dim RTNISRcd, RTNISRMd, RTNISRdiferencia As Double

            ' RTNISRcd is this period's DVIG, SEPD and DVAC days, and RTNISRMd adds the month's
            ' accumulated days, rounded by CInt. When their sum is 0, the category branches below
            ' set IMP1 and CRED to 0.
            RTNISRcd = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total

            RTNISRMd = CInt(RTNISRcd + MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual)


            '--IMPUESTO
            If CONCEPTOS("PGR1").Capturado Then
                ' A captured PGR1 uses Cap1 and is taken as the monthly income with no projection.
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                ingresoMensual = CONCEPTOS("PGR1").Total
            Else
                ' Projected income is this period's PGR1, plus pay accumulated this month, plus
                ' SueldoDiario for each future day: 1500 + 1500 + 214.29 * 14 is about 6000.
                ingresoMensual = CONCEPTOS("PGR1").Total + MANUALES("PGR1").AcumuladoMensual + TRABAJADOR.SueldoDiario * CuotaFijaSubD
            End If

            If CONCEPTOS("PGR1").Total > 0 Then

                'Obtenemos la tabla de impuestos
                Dim TablaIsr113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoMensual)
                Dim TablaIsr114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoMensual)
                Dim TablaIsr115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoMensual)

                'IMPUESTO
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    LimiteImp = TablaIsr113.LimiteInferior
                    CuotaFijaImp = TablaIsr113.CuotaFija
                    ExcedenteImp = (TablaIsr113.Excedente / 100) 'Porcentaje excedente

                    'Segun el Limite inferior, cuota fija y el excedente obtenemos el Impuesto
                    impuestocalculado = ((ingresoMensual - LimiteImp) * ExcedenteImp) + CuotaFijaImp


                    ' For a category that is neither SEMANAL nor QUINCENAL, no branch assigns
                    ' IMP1, so it keeps its previous total.
                    If PERIODO.Categoria = "SEMANAL" Then
                        If PERIODO.IsMesFin Then 'CLOSE
                            If RTNISRMd + RTNISRcd = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = impuestocalculado - MANUALES("IMP1").AcumuladoMensual
                            End If

                        Else
                            If RTNISRMd + RTNISRcd = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Before close, the month's remaining tax becomes a per-day amount
                                ' over the remaining days and is multiplied by this period's days:
                                ' (700 - 200) / 21 * 7 = 166.67. At close the full remainder is
                                ' withheld.
                                CONCEPTOS("IMP1").Total = ((impuestocalculado - MANUALES("IMP1").AcumuladoMensual) / CreditoSueldoMensualD) * RTNISRcd
                            End If
                        End If
                    End If
                    ' The QUINCENAL branch repeats the SEMANAL formulas; the two differ only
                    ' through DiasPeriodo.
                    If PERIODO.Categoria = "QUINCENAL" Then
                        If PERIODO.IsMesFin Then 'CLOSE
                            If RTNISRMd + RTNISRcd = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = impuestocalculado - MANUALES("IMP1").AcumuladoMensual
                            End If

                        Else
                            If RTNISRMd + RTNISRcd = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = ((impuestocalculado - MANUALES("IMP1").AcumuladoMensual) / CreditoSueldoMensualD) * RTNISRcd

                            End If
                        End If
                    End If
                End If

                'CREDITO

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else

                    CreditoSueldoMensual = TablaIsr115.CuotaFija

                    ' A table fee of zero or less gives no credit. If credit was already granted
                    ' this month, CRED becomes its negative so the accumulated amount is offset.
                    If CreditoSueldoMensual > 0 Then
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then 'CLOSE
                                If RTNISRMd + RTNISRcd = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else

                                    CONCEPTOS("CRED").Total = CreditoSueldoMensual - MANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If RTNISRMd + RTNISRcd = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    ' Uses the same per-day scaling as the tax: the fee minus the
                                    ' credit already granted, divided by the remaining days, times
                                    ' this period's days.
                                    CONCEPTOS("CRED").Total = ((CreditoSueldoMensual - MANUALES("CRED").AcumuladoMensual) / CreditoSueldoMensualD) * RTNISRcd
                                End If
                            End If
                        End If
                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then 'CLOSE
                                If RTNISRMd + RTNISRcd = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = CreditoSueldoMensual - MANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If RTNISRMd + RTNISRcd = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = ((CreditoSueldoMensual - MANUALES("CRED").AcumuladoMensual) / CreditoSueldoMensualD) * RTNISRcd

                                End If
                            End If
                        End If
                    Else
                        CONCEPTOS("CRED").Total = 0
                        If MANUALES("CRED").AcumuladoMensual > 0 Then CONCEPTOS("CRED").Total = MANUALES("CRED").AcumuladoMensual * -1
                    End If

                End If


            Else
                ' When PGR1 is zero or less, IMP1 and CRED are zeroed and SUBS is left untouched.
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If


            'NETO

            'Verificar Diferencia Neto
            RTNISRdiferencia = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ' A zero difference leaves 51 and 51A as they were.
            If RTNISRdiferencia > 0 Then
                CONCEPTOS("51").Total = RTNISRdiferencia
                CONCEPTOS("51A").Total = 0
            ElseIf RTNISRdiferencia < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = RTNISRdiferencia
            End If

            ' Before close, a nonzero 51A clears both concepts and sets CRED equal to IMP1. This
            ' period's net is then zero, and a negative balance waits for the closing period.
            If Not PERIODO.IsMesFin And CONCEPTOS("51A").Total <> 0 Then
                'Se Proyecta a mes nuevo
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
            End If

            If PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                ' At close, a negative 51A is scaled by the accumulated DVIG and SEPD days plus
                ' this period's days over SueldoDiarioM: -300 / 28 * (14 + 7) = -225.
                CONCEPTOS("51A").Total = (CONCEPTOS("51A").Total / SueldoDiarioM) * (MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + RTNISRcd)
            End If

            ' A captured 51 clears 51A, and a captured 51A, checked last, clears 51.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Single-period variant with no month-to-date amounts. PGR1 is projected to a month, then tax,
    ''' subsidio and credit are prorated back to this period's days, and both SUBS and CRED reduce
    ''' the net.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO

            Dim N_IMSSc, N_ISRc, N_SuelDiariocc As Double
            Dim Diferencia, Factor As Double
            Dim ingresoMensual, impuestoMensual, subsidioMensual, impuestocalculado As Double

            Dim ExcedenteImp, LimiteImp As Double
            Dim CuotaFijaImp, CuotaFijaSub As Double
            Dim CreditoSueldoMensual As Double
            Dim TablaImpCalculo As CLS_TABLAS_IMPUESTOS

            Dim DiasProyectap As Double

            DiasProyectap = gPARAMS02.DiasProyecta
            ' The fixed 30.4166 replaces the parameter value read just above, so
            ' gPARAMS02.DiasProyecta has no effect in this method.
            DiasProyectap = 30.4166

            N_SuelDiariocc = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total

            ' Captured PGR1 values replace the total before projection, so a captured amount is
            ' projected like a computed one.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
            End If

            ' For example, PGR1 of 1500 over 15 days gives 1500 / 15 * 30.4166 = 3041.66. With no
            ' days worked, the income is 0.
            ingresoMensual = IIf(N_SuelDiariocc > 0, (CONCEPTOS("PGR1").Total / N_SuelDiariocc) * DiasProyectap, 0)

            'Obtenemos la tabla de impuestos
            Dim TablaImp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoMensual)
            Dim TablaSubsidio114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoMensual)
            Dim TablaCredito115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoMensual)

            LimiteImp = TablaImp113.LimiteInferior
            CuotaFijaImp = TablaImp113.CuotaFija
            ' The monthly bracket tax below is prorated back to this period's days, so 700 /
            ' 30.4166 * 15 = 345.21.
            ExcedenteImp = (TablaImp113.Excedente / 100) 'Porcentaje excedente

            'Segun el Limite inferior, cuota fija y el excedente obtenemos el Impuesto
            impuestocalculado = (((ingresoMensual - LimiteImp) * ExcedenteImp) + CuotaFijaImp) / DiasProyectap * N_SuelDiariocc

            CONCEPTOS("IMP1").Total = impuestocalculado

            If CONCEPTOS("IMP1").Capturado Then

                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            Dim LimiteSub As Double = TablaSubsidio114.LimiteInferior 'Límite inferior subsidio
            CuotaFijaSub = TablaSubsidio114.CuotaFija 'Cuota fija subsidio
            Dim ExcedenteSub As Double = TablaSubsidio114.Excedente / 100 'Porcentaje excedente subsidio


            Dim subsidio1 As Double

            ' SUBS is the subsidio scaled by FactorSubcidio and prorated, and SUBN is the share
            ' removed by that factor, prorated the same way. SUBS is kept here and enters the
            ' difference below.
            subsidio1 = ((((ingresoMensual - LimiteSub) * ExcedenteImp * ExcedenteSub) + CuotaFijaSub)) * gPARAMS02.FactorSubcidio
            CONCEPTOS("SUBS").Total = (subsidio1 / DiasProyectap) * N_SuelDiariocc
            CONCEPTOS("SUBN").Total = (((((ingresoMensual - LimiteSub) * ExcedenteImp * ExcedenteSub) + CuotaFijaSub) - subsidio1) / DiasProyectap) * N_SuelDiariocc

            CreditoSueldoMensual = TablaCredito115.CuotaFija

            ' The credit is the fixed fee from table 115 prorated to this period's days; nonzero
            ' captures override it without a Capturado check.
            CONCEPTOS("CRED").Total = (CreditoSueldoMensual / DiasProyectap) * N_SuelDiariocc

            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            Diferencia = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)


            ' Zero or negative differences go to 51A, so a zero difference sets both concepts to
            ' 0.
            If Diferencia > 0 Then
                CONCEPTOS("51").Total = Diferencia
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Diferencia
            End If

            ' 51 requires Capturado but 51A takes any nonzero Cap, and neither block clears the
            ' other.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If


        Catch ex As Exception
            ' Errors are shown and swallowed, and concepts already written keep their new totals.
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region
End Class
