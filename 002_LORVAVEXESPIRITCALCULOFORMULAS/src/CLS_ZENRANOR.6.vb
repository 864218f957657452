' Computes the withholding-tax, employment-subsidy and credit concepts for one worker in one
' payroll period. Every method reads and writes the Total of concepts addressed by string code in
' a shared collection, so each expects earlier formulas to have filled concepts such as PGR1,
' PGR3, DNOM or DPEND. Tax amounts come from CLS_TABLAS_IMPUESTOS rows selected by an income
' figure: excess over LimiteInferior times Excedente percent, plus CuotaFija. Captured values
' (Capturado, Cap1 to Cap3) replace computed ones, usually the first non-zero of the three. Every
' method catches its own exceptions, shows them in a message box and returns no value.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_USUARIO
Imports LORVAVEX.ESPIRIT.MOD_PUBLIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.FORMULAS.CLS_LR_ARGS
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports System.Windows.Forms

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

#Region "51_ISPT_SUByS"

    ''' <summary>
    ''' Projects the month's gross income from 14-day periods, computes the monthly tax (IMP1) and
    ''' credit (CRED), prorates them to the current period, then splits the net into 51 when
    ''' positive or 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'formulas sin probar
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mMANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim dSueldoDiario As Double
            Dim iDiasMes As Integer
            Dim dTotalPercepcionesPendientes As Double
            Dim dTotalPercepcionesProyectadas As Double
            Dim iNumeroDiasMes As Integer
            Dim dDiasProyectados As Double
            Dim dDiasPendientes As Double

            Dim iTotalPercepcionesReales As Integer
            Dim dTotalPercepciones As Double
            Dim iIngresoDiarioMensual As Integer
            Dim IngresoGravadoMensual As Double
            Dim dSubsidioProyecta As Double
            Dim dSubsidioReal As Double
            Dim ImpuestoProyecta As Double
            Dim ImpuestoReal As Double
          

            Dim dResultado As Double
            Dim tbISPT_1_13 As CLS_TABLAS_IMPUESTOS
            Dim tbISPT_1_14 As CLS_TABLAS_IMPUESTOS
            Dim tbISPT_1_15 As CLS_TABLAS_IMPUESTOS

            Dim dTotalSemanaPeriodo As Double
            Dim fSubsidioFactor As Double

            ' Counts the periods left in the month, including the current one. For example,
            ' SecuenciasMes 3 and SecuenciaActual 2 give 2. A result below 1 is raised to 1, which
            ' keeps dDiasPendientes at 14 or more outside month end.
            dTotalSemanaPeriodo = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
            If dTotalSemanaPeriodo <= 0 Then dTotalSemanaPeriodo = 1

            iDiasMes = 14
            ' With 2 periods left this gives 28 days, then 14 after the current period's own days
            ' are removed, so only future periods are projected. At month end nothing is
            ' projected.
            dDiasProyectados = IIf(mPER.IsMesFin, 0, dTotalSemanaPeriodo * iDiasMes)
            If dDiasProyectados > 0 Then dDiasProyectados -= iDiasMes
            ' Counts the current period in, unlike dDiasProyectados: 2 periods left give 28. It is
            ' the divisor of the prorating below.
            dDiasPendientes = IIf(mPER.IsMesFin, 0, dTotalSemanaPeriodo * iDiasMes)
            ' Day count for the whole month, for example 3 periods × 14 = 42. The month-end
            ' rescaling of 51A divides by it.
            iIngresoDiarioMensual = mPER.SecuenciasMes * iDiasMes
                 
            dTotalPercepcionesProyectadas = mCONCEP("DVIG").Total + mCONCEP("SEPD").Total + mCONCEP("DVAC").Total
            ' CInt rounds the sum to a whole number. It is only tested against zero below, to skip
            ' prorating when the worker has no days at all.
            iTotalPercepcionesReales = CInt(dTotalPercepcionesProyectadas + mMANU("DVIG").AcumuladoMensual + mMANU("SEPD").AcumuladoMensual + mMANU("DVAC").AcumuladoMensual)

            ' A captured PGR1 replaces the projection outright, with no month accumulation added.
            ' Otherwise current total 1000, accumulated 500, daily wage 100 and 14 projected days
            ' give 1000 + 500 + 1400 = 2900.
            If mCONCEP("PGR1").Capturado Then
                mCONCEP("PGR1").Total = mCONCEP("PGR1").Cap1
                dResultado = mCONCEP("PGR1").Total
            Else
                dResultado = mCONCEP("PGR1").Total + mMANU("PGR1").AcumuladoMensual + (mTRAB.SueldoDiario * dDiasProyectados)
            End If

            ' The test is on this period's PGR1 Total, not on the projected income, so a period
            ' with no gross of its own zeroes IMP1 and CRED even when earlier periods had income.
            If mCONCEP("PGR1").Total > 0 Then

                'tablas de impuestos
                tbISPT_1_13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dResultado)
                tbISPT_1_14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dResultado)
                tbISPT_1_15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dResultado)

                If mCONCEP("IMP1").Capturado = True Then
                    mCONCEP("IMP1").Total = mCONCEP("IMP1").Cap1
                Else
                    'isPT
                    Dim QBaseISPT As Double
                    Dim fLimite As Double
                    Dim fExedente As Double
                    Dim fImporte As Double

                    ' For a row with LimiteInferior 2000, CuotaFija 100 and Excedente 10, an
                    ' income of 2900 gives (2900 − 2000) × 0.10 + 100 = 190 for the month.
                    QBaseISPT = tbISPT_1_13.LimiteInferior
                    fLimite = tbISPT_1_13.CuotaFija
                    fExedente = tbISPT_1_13.Excedente / 100
                    Dim mImpusto As Double = 0
                    mImpusto = ((dResultado - QBaseISPT) * fExedente) + fLimite

                    'prorrateo
                    If mPER.Categoria = "CATORCENAL" Then
                        If mPER.IsMesFin = True Then
                            If iTotalPercepcionesReales + dTotalPercepcionesProyectadas = 0 Then
                                mCONCEP("IMP1").Total = 0
                            Else
                                ' At month end the period takes the whole month's tax less the
                                ' IMP1 already withheld this month, so the total for the month
                                ' matches the table amount.
                                mCONCEP("IMP1").Total = (mImpusto - (mMANU("IMP1").AcumuladoMensual))
                            End If

                        Else
                            If iTotalPercepcionesReales + dTotalPercepcionesProyectadas = 0 Then
                                mCONCEP("IMP1").Total = 0
                            Else
                                ' Outside month end, the tax still owed is spread per pending day
                                ' and then multiplied by this period's day total. For example,
                                ' (190 − 0) / 28 × 14 = 95.
                                mCONCEP("IMP1").Total = ((mImpusto - (mMANU("IMP1").AcumuladoMensual)) / dDiasPendientes) * dTotalPercepcionesProyectadas
                            End If
                        End If
                    End If
                End If

                If mCONCEP("CRED").Capturado = True Then
                    mCONCEP("CRED").Total = mCONCEP("CRED").Cap1
                Else
                    'credito al salario
                    Dim fLimiteCred As Double

                    ' Uses the CuotaFija of the credit table row for the same projected income.
                    ' The prorating follows the same rules as for IMP1, and non-CATORCENAL periods
                    ' leave CRED untouched.
                    fLimiteCred = tbISPT_1_15.CuotaFija
                    If fLimiteCred > 0 Then
                        'prorrateo
                        If mPER.Categoria = "CATORCENAL" Then
                            If mPER.IsMesFin = True Then
                                If iTotalPercepcionesReales + dTotalPercepcionesProyectadas = 0 Then
                                    mCONCEP("CRED").Total = 0
                                Else
                                    mCONCEP("CRED").Total = (fLimiteCred - (mMANU("CRED").AcumuladoMensual))
                                End If

                            Else
                                If iTotalPercepcionesReales + dTotalPercepcionesProyectadas = 0 Then
                                    mCONCEP("CRED").Total = 0
                                Else
                                    mCONCEP("CRED").Total = ((fLimiteCred - (mMANU("CRED").AcumuladoMensual)) / dDiasPendientes) * dTotalPercepcionesProyectadas
                                End If
                            End If
                        End If
                    Else
                        ' When the table gives no credit, any credit already granted this month is
                        ' reversed as a negative CRED. For example, an accumulated 80 becomes −80.
                        mCONCEP("CRED").Total = 0
                        If mMANU("CRED").AcumuladoMensual > 0 Then
                            mCONCEP("CRED").Total = mMANU("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                mCONCEP("IMP1").Total = 0
                mCONCEP("CRED").Total = 0
            End If

            ' Net tax minus credit. A result of exactly zero matches neither branch below, so 51
            ' and 51A keep their earlier Totals.
            dTotalPercepcionesPendientes = mCONCEP("IMP1").Total - mCONCEP("CRED").Total

            'Comparacion ISPT Y SUBSIDIO
            If dTotalPercepcionesPendientes > 0 Then
                mCONCEP("51").Total = dTotalPercepcionesPendientes
                mCONCEP("51A").Total = 0
            ElseIf dTotalPercepcionesPendientes < 0 Then
                mCONCEP("51").Total = 0
                mCONCEP("51A").Total = dTotalPercepcionesPendientes
            End If

            'ISPT Quincenal
            If (Not mPER.IsMesFin) And mCONCEP("51A").Total <> 0 Then
                mCONCEP("51").Total = 0
                mCONCEP("51A").Total = 0
                mCONCEP("CRED").Total = mCONCEP("IMP1").Total
            End If

            'ISPT Proyección de Días y Vigencias
            If mPER.IsMesFin And mCONCEP("51A").Total < 0 Then
                mCONCEP("51A").Total = mCONCEP("51A").Total / iIngresoDiarioMensual * (mMANU("DVIG").AcumuladoMensual + mMANU("SEPD").AcumuladoMensual + dTotalPercepcionesProyectadas)
            End If


            ' A captured 51 takes the first non-zero of Cap1 to Cap3 and always clears 51A. If all
            ' three are zero, the computed 51 stays but 51A is still cleared. The 51A block below
            ' does the same in mirror image, and because it runs second it wins when both are
            ' captured.
            If mCONCEP("51").Capturado Then
                If mCONCEP("51").Cap1 <> 0 Then
                    mCONCEP("51").Total = mCONCEP("51").Cap1
                ElseIf mCONCEP("51").Cap2 <> 0 Then
                    mCONCEP("51").Total = mCONCEP("51").Cap2
                ElseIf mCONCEP("51").Cap3 <> 0 Then
                    mCONCEP("51").Total = mCONCEP("51").Cap3
                End If
                mCONCEP("51A").Total = 0
            End If

            If mCONCEP("51A").Capturado Then
                If mCONCEP("51A").Cap1 <> 0 Then
                    mCONCEP("51A").Total = mCONCEP("51A").Cap1
                ElseIf mCONCEP("51A").Cap2 <> 0 Then
                    mCONCEP("51A").Total = mCONCEP("51A").Cap2
                ElseIf mCONCEP("51A").Cap3 <> 0 Then
                    mCONCEP("51A").Total = mCONCEP("51A").Cap3
                End If
                mCONCEP("51").Total = 0
            End If

        Catch ex As Exception
            ' The message carries the worker's Clave so the failing record can be found. Execution
            ' continues with whatever Totals were already written.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & (mTRABAJADOR.Clave.Trim & "): " & ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Turns the period's gross (PGR1) into a figure on a dTotalDias-day basis, applies the tax,
    ''' subsidy and credit tables to it, and scales each result back to the period's days (DNOM +
    ''' DPEND).
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim dbRazon As Double
            Dim pIngresoMensual As Double

            Dim dbResultAX As Double
            Dim dTotalDias As Double
            Dim dISPT As Double
            Dim dSUBN As Double
            Dim dSUBS As Double

            Dim predicadoSubs As String
            Dim dtDatos As System.Data.DataTable
            Dim dbLimInfISPT As Double
            Dim dbCuotasFijasISPT As Double
            Dim dbPorcExcedenteISPT As Double
            Dim dbISPT As Double

            Dim dbLimInfSS As Double
            Dim dbCuotasFijasSS As Double
            Dim dbPorcExcedenteSS As Double
            Dim dbSubsidio As Double
            Dim dbCuotaFija12 As Double

            Dim TablaImp113 As CLS_TABLAS_IMPUESTOS
            Dim TablaImp114 As CLS_TABLAS_IMPUESTOS
            Dim TablaImp115 As CLS_TABLAS_IMPUESTOS

            dTotalDias = gPARAMS02.DiasProyecta
            ' This fixed value replaces the parameter read on the line above, so every scaling in
            ' this method uses it.
            dTotalDias = 30.4166

            ' The period's day count is the sum of the DNOM and DPEND Totals. It converts between
            ' per-period amounts and the dTotalDias basis in both directions.
            dbRazon = mCONCEP("DNOM").Total + mCONCEP("DPEND").Total

            'se debe dividir la prooyeccion el total de dias del periodo 
            dbResultAX = mCONCEP("PGR1").Total / dbRazon * dTotalDias
            
            ' A non-zero capture of PGR1 replaces its Total even when Capturado is not set, and
            ' the basis is recomputed from it.
            If Not mCONCEP("PGR1").Cap1 = 0 Then
                mCONCEP("PGR1").Total = mCONCEP("PGR1").Cap1
                dbResultAX = mCONCEP("PGR1").Total / dbRazon * dTotalDias
            ElseIf Not mCONCEP("PGR1").Cap2 = 0 Then
                mCONCEP("PGR1").Total = mCONCEP("PGR1").Cap2
                dbResultAX = mCONCEP("PGR1").Total / dbRazon * dTotalDias
            ElseIf Not mCONCEP("PGR1").Cap3 = 0 Then
                mCONCEP("PGR1").Total = mCONCEP("PGR1").Cap3
                dbResultAX = mCONCEP("PGR1").Total / dbRazon * dTotalDias
            End If
            ' Dividing a Double by zero days gives Infinity or NaN instead of an exception, so the
            ' basis is reset to zero. That also makes every scaled Total below zero.
            If dbRazon = 0 Then dbResultAX = 0

            'ISPT
            TablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dbResultAX)
            TablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dbResultAX)
            TablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dbResultAX)

            dbLimInfISPT = TablaImp113.LimiteInferior
            dbCuotasFijasISPT = TablaImp113.CuotaFija
            dbPorcExcedenteISPT = TablaImp113.Excedente / 100
            dbISPT = ((dbResultAX - dbLimInfISPT) * dbPorcExcedenteISPT) + dbCuotasFijasISPT
            ' The monthly tax is turned back into a per-day amount and multiplied by the period's
            ' days. For example, 304.17 / 30.4166 × 15 ≈ 150.
            mCONCEP("IMP1").Total = (dbISPT / dTotalDias) * dbRazon

            'proceso de Captura
            If mCONCEP("IMP1").Capturado Then
                If Not mCONCEP("IMP1").Cap1 = 0 Then
                    mCONCEP("IMP1").Total = mCONCEP("IMP1").Cap1
                ElseIf Not mCONCEP("IMP1").Cap2 = 0 Then
                    mCONCEP("IMP1").Total = mCONCEP("IMP1").Cap2
                ElseIf Not mCONCEP("IMP1").Cap3 = 0 Then
                    mCONCEP("IMP1").Total = mCONCEP("IMP1").Cap3
                End If
            End If

            'subsidio
            dbLimInfSS = TablaImp114.LimiteInferior
            dbCuotasFijasSS = TablaImp114.CuotaFija
            dbPorcExcedenteSS = TablaImp114.Excedente / 100

            ' The subsidy base uses the excess percentages of both the tax table (113) and the
            ' subsidy table (114), plus the subsidy CuotaFija. FactorSubcidio then scales that
            ' base.
            dbSubsidio = (((dbResultAX - dbLimInfSS) * dbPorcExcedenteISPT * dbPorcExcedenteSS) + dbCuotasFijasSS) * gPARAMS02.FactorSubcidio
            mCONCEP("SUBS").Total = (dbSubsidio / dTotalDias) * dbRazon

            ' SUBN is the same base minus the factored subsidy. With a base of 200 and a factor of
            ' 0.8, SUBS starts from 160 and SUBN from 40, before both are scaled to the period.
            mCONCEP("SUBN").Total = ((dbResultAX - dbLimInfSS) * dbPorcExcedenteISPT * dbPorcExcedenteSS + dbCuotasFijasSS - dbSubsidio) / dTotalDias * dbRazon


            'FACTOR AL ISPT CREDITO AL SALARIO 
            dbCuotaFija12 = TablaImp115.CuotaFija
            mCONCEP("CRED").Total = (dbCuotaFija12 / dTotalDias) * dbRazon
            ' As with PGR1, a non-zero CRED capture overrides the computed credit whether or not
            ' Capturado is set.
            If Not mCONCEP("CRED").Cap1 = 0 Then
                mCONCEP("CRED").Total = mCONCEP("CRED").Cap1
            ElseIf Not mCONCEP("CRED").Cap2 = 0 Then
                mCONCEP("CRED").Total = mCONCEP("CRED").Cap2
            ElseIf Not mCONCEP("CRED").Cap3 = 0 Then
                mCONCEP("CRED").Total = mCONCEP("CRED").Cap3
            End If


            Dim rProceso As Double
            rProceso = (mCONCEP("IMP1").Total - (mCONCEP("SUBS").Total + mCONCEP("CRED").Total))
            ' A zero or negative result goes to 51A and clears 51, so exactly one of the pair
            ' carries the net amount.
            If rProceso > 0 Then
                mCONCEP("51").Total = rProceso
                mCONCEP("51A").Total = 0
            Else
                mCONCEP("51").Total = 0
                mCONCEP("51A").Total = rProceso
            End If

            ' A capture of 51 is honored only when Capturado is set. The 51A override below checks
            ' only for non-zero captures. Neither override clears the other concept.
            If mCONCEP("51").Capturado Then
                'proceso caputura
                If Not mCONCEP("51").Cap1 = 0 Then
                    mCONCEP("51").Total = mCONCEP("51").Cap1
                ElseIf Not mCONCEP("51").Cap2 = 0 Then
                    mCONCEP("51").Total = mCONCEP("51").Cap2
                ElseIf Not mCONCEP("51").Cap3 = 0 Then
                    mCONCEP("51").Total = mCONCEP("51").Cap3
                End If
            End If

            'proceso caputura
            If Not mCONCEP("51A").Cap1 = 0 Then
                mCONCEP("51A").Total = mCONCEP("51A").Cap1
            ElseIf Not mCONCEP("51A").Cap2 = 0 Then
                mCONCEP("51A").Total = mCONCEP("51A").Cap2
            ElseIf Not mCONCEP("51A").Cap3 = 0 Then
                mCONCEP("51A").Total = mCONCEP("51A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & (mTRABAJADOR.Clave.Trim & "): " & ex.Message))
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Adds the extra tax caused by annual amounts in concepts 30, 21 and 25 when they are marked
    ''' with Reglamento 86. The result is stored in 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ImporteNormal As Double
            Dim dbDifBruto As Double
            Dim dbDifExento As Double
            Dim DiasPeriodo As Integer = 30

            ' A 30-day salary is the base. Its tax, held in isptNormal, is the reference against
            ' which each added amount is measured.
            Dim SueldoQuincena As Double = mTRABAJADOR.SueldoDiario * DiasPeriodo
            Dim isptNormal As New CLS_IMPUESTOS
            Dim isptMasDifNormal As New CLS_IMPUESTOS
            Dim isptMasDifExento As New CLS_IMPUESTOS

            Dim DifISPT As Double
            Dim SueldoDiarioNormal As Double
            Dim rate As Double
            Dim SueldoDiarioExento As Double
            Dim SueldoQuincenaNormal As Double
            Dim SueldoQuincenaExento As Double

            isptNormal.CalculoReglamento113_(SueldoQuincena)

            ' Concept 30 can take its amount from a 51B capture (Cap1), or from a 51D capture
            ' whose Cap3 is 1. When 51D is captured with another Cap3, ImporteNormal keeps its
            ' default of zero.
            If mCONCEP("30").Reglamento = 86 Then
                If mCONCEP("51B").Capturado Then
                    ImporteNormal = mCONCEP("51B").Cap1
                ElseIf mCONCEP("51D").Capturado Then
                    If mCONCEP("51D").Cap3 = 1 Then
                        ImporteNormal = mCONCEP("51D").Cap1
                    End If
                Else
                    ' Only the taxable part (30 less EX30) counts. It is spread over the year and
                    ' the 30-day share is added to the base salary. The tax increase divided by
                    ' that share gives a rate, which is applied to the whole difference. For
                    ' example, 3650 gives 300 for the period; if the tax rises by 30, the rate is
                    ' 0.10 and the amount is 365.
                    dbDifBruto = (mCONCEP("30").Total - mCONCEP("EX30").Total)
                    SueldoQuincenaNormal = (dbDifBruto / 365) * DiasPeriodo
                    SueldoDiarioNormal = SueldoQuincena + SueldoQuincenaNormal
                    isptMasDifNormal.CalculoReglamento113_(SueldoDiarioNormal)
                    DifISPT = isptMasDifNormal.ISPT - isptNormal.ISPT
                    ' The guard avoids dividing by a zero share when the concept's taxable
                    ' difference is zero.
                    If SueldoQuincenaNormal <> 0 Then
                        rate = DifISPT / SueldoQuincenaNormal
                        ImporteNormal = dbDifBruto * rate
                    Else
                        ImporteNormal = 0
                    End If
                End If
            Else
                ImporteNormal = 0
            End If


            Dim ImporteExento As Double
            ' Concept 21 follows the same marginal-rate steps with EX21 as its exempt part.
            If mCONCEP("21").Reglamento = 86 Then
                dbDifExento = mCONCEP("21").Total - mCONCEP("EX21").Total
                'sueldo exento asignado
                SueldoQuincenaExento = (dbDifExento / 365) * DiasPeriodo
                SueldoDiarioExento = SueldoQuincena + SueldoQuincenaExento
                ' isptMasDifExento is also used for concept 25, and it is recalculated before each
                ' ISPT read, so the two results do not mix.
                isptMasDifExento.CalculoReglamento113_(SueldoDiarioExento)
                DifISPT = isptMasDifExento.ISPT - isptNormal.ISPT
                If SueldoQuincenaExento <> 0 Then
                    rate = DifISPT / SueldoQuincenaExento
                    ImporteExento = dbDifExento * rate
                Else
                    ImporteExento = 0
                End If
            Else
                ImporteExento = 0
            End If

            Dim ImporteEventual As Double
            If mCONCEP("25").Reglamento = 86 Then
                ' Concept 25 has no exempt part subtracted, so its whole Total is annualized and
                ' taxed at the marginal rate.
                dbDifExento = mCONCEP("25").Total
                'sueldo exento asignado
                SueldoQuincenaExento = (dbDifExento / 365) * DiasPeriodo
                SueldoDiarioExento = SueldoQuincena + SueldoQuincenaExento
                isptMasDifExento.CalculoReglamento113_(SueldoDiarioExento)
                DifISPT = isptMasDifExento.ISPT - isptNormal.ISPT

                If SueldoQuincenaExento <> 0 Then
                    rate = DifISPT / SueldoQuincenaExento
                    ImporteEventual = dbDifExento * rate
                Else
                    ImporteEventual = 0
                End If

            Else
                ImporteEventual = 0
            End If

            ' The sum always overwrites 51B's Total, including the case where the captured Cap1
            ' was taken as the concept 30 amount.
            mCONCEP("51B").Total = ImporteNormal + ImporteExento + ImporteEventual

            ' In a period with IsEspecial set but not IsEspecial2, only 51B remains. The regular
            ' tax, credit and their net concepts are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEP("51A").Total = 0
                mCONCEP("51").Total = 0
                mCONCEP("IMP1").Total = 0
                mCONCEP("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the PGR3 amount at the worker's effective tax rate on a full month's salary, unless
    ''' 51C was captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim iDiasMes As Integer
            Dim dSueldoMensual As Double
            Dim isptMasDifNormal As New CLS_IMPUESTOS
            Dim RazonSociedad As Double = 0
            Dim dTotalPrima As Double
            Dim Impuesto As CLS_CONCEPTO
            Dim Importe As Double

            ' The concept is written through this reference, so every write to Impuesto.Total
            ' below goes to 51C.
            Impuesto = mCONCEPTOS("51C")
            'prima de antiguedad
            If Impuesto.Capturado = True Then
                ' A captured 51C takes the first non-zero of Cap1 to Cap3. If all are zero, the
                ' Total is forced to zero instead of being left as it was.
                If Impuesto.Cap1 <> 0 Then
                    Impuesto.Total = Impuesto.Cap1
                ElseIf Impuesto.Cap2 <> 0 Then
                    Impuesto.Total = Impuesto.Cap2
                ElseIf Impuesto.Cap3 <> 0 Then
                    Impuesto.Total = Impuesto.Cap3
                Else
                    Impuesto.Total = 0
                End If
            Else
                ' The month is the one containing the period's FechaInicial, so February yields 28
                ' or 29 days and the monthly salary follows.
                iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                dSueldoMensual = (mTRABAJADOR.SueldoDiario * iDiasMes)
                'calculo ISPT completo
                isptMasDifNormal.CalculoReglamento113_(dSueldoMensual)

                'razon de sociedad ISPT
                RazonSociedad = isptMasDifNormal.ISPT / dSueldoMensual
                'razon de sociedad
                dTotalPrima = mCONCEPTOS("PGR3").Total
                Importe = (dTotalPrima * RazonSociedad)
                Impuesto.Total = Importe
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#Region "noAplica"


    ''' <summary>
    ''' Only a captured 51D is changed: Cap3 = 0 sets the Total to Cap1, and any other Cap3 sets it
    ''' to 0.01. d_51x_REGLAMENTO_86_ separately reads Cap3 = 1 to take Cap1 as its normal amount.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mImpuesto As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mImpuesto.Capturado Then
                If mImpuesto.Cap3 = 0 Then
                    mImpuesto.Total = mImpuesto.Cap1
                Else
                    mImpuesto.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1 to Cap3 for 51B without checking Capturado. If all are zero
    ''' the Total is kept, so a sum written by d_51x_REGLAMENTO_86_ survives unless a capture
    ''' replaces it.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("51B").Cap1 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf Not .Item("51B").Cap2 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf Not .Item("51B").Cap3 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies captured values or pending balances to 51C. A capture uses only Cap1, and a zero
    ''' Cap1 clears the Total.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0#
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    'actualiza el pago del saldo a favor en este periodo
                    Dim DifImporteNeto As Double
                    Dim oSaldo As CLS_SALDOS
                    ' Each balance row for 51C adds to the Total that 51C already has, without
                    ' resetting it. The Saldo field is overwritten on each match, so with several
                    ' matching rows only the last remainder is kept.
                    For Each oSaldo In mSALDOS
                        If oSaldo.ClaveConcepto = "51C" Then
                            ' The installment is paid unless the balance is smaller. Saldo 500
                            ' with Descuento 200 pays 200 and leaves 300. Saldo 150 with Descuento
                            ' 200 pays 150 and leaves 0.
                            DifImporteNeto = oSaldo.Saldo - oSaldo.Descuento
                            With mCONCEPTOS.Item("51C")
                                .Total += IIf(DifImporteNeto > 0, oSaldo.Descuento, oSaldo.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(DifImporteNeto > 0, DifImporteNeto, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1 to Cap3 for 51E, with no Capturado check. When all three
    ''' are zero, the existing Total stays as it is.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not .Item("51E").Cap1 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf Not .Item("51E").Cap2 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf Not .Item("51E").Cap3 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

End Class
