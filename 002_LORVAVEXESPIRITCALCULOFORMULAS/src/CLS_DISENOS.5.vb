' Computes the withholding concepts of one worker for one payroll period by reading and writing
' the Total of entries in a concept collection keyed by code strings. Month-to-date figures are
' read from a second collection through AcumuladoMensual. Each d_51_ISPT variant derives IMP1 from
' a bracket row (or a period table) on a base of PGR1 plus PSGR, and derives CRED the same way. It
' then nets the two into 51 when the result is positive or 51A when it is negative. The variants
' differ in how they spread the month across periods: by days, by remaining periods, by gravado
' days, or not at all. A concept flagged Capturado replaces the computed Total with its Cap1, and
' the 51/51A overrides run last so they prevail. Every method catches its own exceptions and shows
' a MessageBox, so values written before a failure stay written.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.COMUN
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Day-based variant. Current and month-accumulated PGR1 are turned into a daily rate, scaled
    ''' to a DiasProyecta-day month, and run through the GetTablaImpuestos113 bracket. Tax already
    ''' accumulated this month is subtracted, and only the share for this payroll's days is kept.
    ''' Results go into the IMP1, SUBS, CRED, 51 and 51A Totals of mCONCEPTOS. No return value is
    ''' assigned.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '======================================================================
        'Calcula 51 impuesto,51A subsidio
        'se calcula con los dias de la nomian
        'fecha   : Sep/02/2006
        'Modifico: Jul/29/2011
        '======================================================================
        Dim mTotalGravado As Double
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mISR As Double
        Dim mCUOTAFIJA As Double
        Dim mCRED As Double

        Dim mFactor As Double
        Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS
        Dim mPERIODOr As CLS_PERIODO
        Dim mLimiteInferior As Double

        Dim mTRABAJADORr As CLS_TRABAJADORc
        Try
            mTRABAJADORr = mTRABAJADOR
            mCONCEPTOSr = mCONCEPTOS
            mPERIODOr = mPERIODO
            Dim mANUALESr = mANUALES
            'Se tiene que buscar los dias que se deben proyectar
            Dim mDiasProyectar As Double = gPARAMS02.DiasProyecta
            ' Days in this payroll are DVIG, SEPD, DPEND, DVAC and DIASC minus DAUS. For example,
            ' 15 DVIG with 2 DAUS gives 13. This value both feeds the daily rate and prorates the
            ' final tax.
            Dim mDiasProyectados As Double = mCONCEPTOSr("DVIG").Total +
                                                   mCONCEPTOSr("SEPD").Total +
                                                   mCONCEPTOSr("DPEND").Total +
                                                   mCONCEPTOSr("DVAC").Total +
                                                   mCONCEPTOSr("DIASC").Total
            mDiasProyectados -= mCONCEPTOSr("DAUS").Total
            Dim mDiasProyectadosA = mANUALESr("DVIG").AcumuladoMensual +
                                                     mANUALESr("SEPD").AcumuladoMensual +
                                                     mANUALESr("DPEND").AcumuladoMensual +
                                                     mANUALESr("DVAC").AcumuladoMensual +
                                                     mANUALESr("DIASC").AcumuladoMensual


            mDiasProyectadosA -= mANUALESr("DAUS").AcumuladoMensual
            Dim mDiasTrabajados = mDiasProyectados + mDiasProyectadosA

            ' Tax and credit are computed only when this period's PGR1 is positive. A zero or
            ' negative base goes to the Else branch, which zeroes IMP1, SUBS and CRED.
            If mCONCEPTOSr("PGR1").Total > 0 Then

                'Se cambio para que ajuste el proyectar dias 20/Jun/2016

                mTotalGravado = (mANUALESr("PGR1").AcumuladoMensual + mCONCEPTOSr("PGR1").Total)

                ' Projects the month's taxable pay by daily rate. For example, 3000 accumulated
                ' plus 1500 now over 15 + 15 = 30 days, with DiasProyecta 30.4, gives 4500 / 30 *
                ' 30.4 = 4560. The projection is skipped when mDiasTrabajados is zero, because Double
                ' division by zero yields Infinity or NaN instead of raising an error.
                If mDiasTrabajados <> 0 Then mTotalGravado = (mTotalGravado / mDiasTrabajados) * mDiasProyectar


                'Ajuste 23-Enero-2020.
                'Se incremeta validacion para que si en el concepto se captura el importe gravable lo reemplaze

                If mCONCEPTOSr("PGR1").Capturado = True Then

                    ' A captured PGR1 replaces both the concept Total and the base. The captured
                    ' amount is used as the full monthly base without the daily projection above.
                    mCONCEPTOSr("PGR1").Total = mCONCEPTOSr("PGR1").Cap1

                    mTotalGravado = mCONCEPTOSr("PGR1").Total


                End If


                ' PSGR is added after the projection and after the capture override, so it is
                ' never scaled by days. For example, a projected 4560 plus PSGR 200 gives a base
                ' of 4760.
                mTotalGravado += mCONCEPTOSr("PSGR").Total


                mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalGravado)
                Dim mTablaImpuestos3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalGravado)
                Dim mTablaImpuestos2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalGravado)
                mLimiteInferior = mTablaImpuestos.LimiteInferior
                mCUOTAFIJA = mTablaImpuestos.CuotaFija
                mFactor = mTablaImpuestos.Excedente / 100

                ' Bracket formula with a hypothetical row of LimiteInferior 4000, Excedente 10 and
                ' CuotaFija 300 on a base of 4760: (760 × 0.10) + 300 = 376.
                mISR = ((mTotalGravado - mLimiteInferior) * mFactor) + mCUOTAFIJA
                ' Subtracting IMP1 already accumulated this month makes the month total come out
                ' right across periods. Continuing the example: 376 − 150 = 226, then 226 / 30.4 ×
                ' 15 ≈ 111.51 for a 15-day payroll.
                mISR -= mANUALESr("IMP1").AcumuladoMensual
                mISR = (mISR / mDiasProyectar) * mDiasProyectados

                ' IMP1 is written before its capture check so that a captured Cap1 can replace it.
                mCONCEPTOSr("IMP1").Total = mISR

                'Ajuste 23-Enero-2020.
                'Se incremeta validacion para que si en el concepto se captura el importe de impuesto
                If mCONCEPTOSr("IMP1").Capturado = True Then mCONCEPTOSr("IMP1").Total = mCONCEPTOSr("IMP1").Cap1

                ' SUBS is always zero in this branch; the credit amount is carried in CRED
                ' instead.
                mCONCEPTOSr("SUBS").Total = 0

                ' CRED takes only the CuotaFija of the row, with no excess part. It then goes
                ' through the same steps as IMP1: subtract the month's accumulated CRED, then
                ' prorate by DiasProyecta and this payroll's days.
                mCRED = mTablaImpuestos2.CuotaFija
                mCRED -= mANUALESr("CRED").AcumuladoMensual
                mCRED = (mCRED / mDiasProyectar) * mDiasProyectados
                mCONCEPTOSr("CRED").Total = mCRED

                'Ajuste 23-Enero-2020.
                'Se incremeta validacion para que si en el concepto se captura el importe del credito
                If mCONCEPTOSr("CRED").Capturado Then mCONCEPTOSr("CRED").Total = mCONCEPTOSr("CRED").Cap1

            Else

                ' With no positive PGR1 all three components are cleared, so the netting below
                ' gives zero.
                mCONCEPTOSr("IMP1").Total = 0
                mCONCEPTOSr("SUBS").Total = 0
                mCONCEPTOSr("CRED").Total = 0

            End If

            '------- Calcula el 51
            Dim mImpuestoTotal As Double = mCONCEPTOSr("IMP1").Total - mCONCEPTOSr("CRED").Total
            ' IMP1 minus CRED decides the side. For example, 111.51 − 40 = 71.51 goes to 51, while
            ' 111.51 − 150 = −38.49 goes to 51A with its negative sign kept. An exact zero writes
            ' neither, so both keep the Total they had on entry.
            If mImpuestoTotal > 0 Then
                mCONCEPTOSr("51").Total = mImpuestoTotal
                mCONCEPTOSr("51A").Total = 0

            Else
                If mImpuestoTotal < 0 Then
                    mCONCEPTOSr("51").Total = 0
                    mCONCEPTOSr("51A").Total = mImpuestoTotal
                End If
            End If

            ''Ajuste 23-Enero-2020.
            'Se incremeta validacion paraque si en el concepto se captura el 
            'importe  del imp. 51 o impuesto a favor 51.1 se reemplace

            If mCONCEPTOSr("51").Capturado = True Then

                ' A captured 51 forces 51A to zero. Because the 51A check follows, capturing both
                ' leaves 51 at zero and 51A at its Cap1.
                mCONCEPTOSr("51").Total = mCONCEPTOSr("51").Cap1
                mCONCEPTOSr("51A").Total = 0


            End If

            If mCONCEPTOSr("51A").Capturado = True Then


                mCONCEPTOSr("51").Total = 0
                mCONCEPTOSr("51A").Total = mCONCEPTOSr("51A").Cap1

            End If

        Catch ex As Exception
            ' The message includes the worker's Clave. Concepts written before the exception keep
            ' their new Totals.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADORr.Clave.Trim() & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Period-count variant. This period's PGR1 is multiplied by the number of periods left in the
    ''' month, including this one, and added to the accumulated PGR1 to get a month base. The
    ''' month's tax and credit minus what was accumulated are then divided evenly over the remaining
    ''' periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '======================================================================
        'Calcula 51 impuesto,51A subsidio
        'se calcula con los dias de la nomina
        'fecha   : Sep/02/2006
        'Modifico: Jul/2011
        '======================================================================
        Dim mTotalGravado As Double
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mISR As Double
        Dim mCUOTAFIJA As Double
        Dim mCRED As Double
        Dim mImpuestoTotal As Double

        Dim mFactor As Double
        Dim mTablaImpuestos, mTablaImpuestos2, mTablaImpuestos3 As CLS_TABLAS_IMPUESTOS
        Dim mPERIODOr As CLS_PERIODO
        Dim mLimiteInferior As Double

        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim mMESESr As Integer


        Try
            mTRABAJADORr = mTRABAJADOR
            mCONCEPTOSr = mCONCEPTOS
            mPERIODOr = mPERIODO
            Dim mANUALESr = mANUALES

            mMESESr = mPERIODOr.SecuenciasMes - mPERIODOr.SecuenciaActual + 1

            If mMESESr <= 0 Then mMESESr = 1

            ' A captured PGR1 is used as the whole month base, without multiplying by remaining
            ' periods or adding the accumulation.
            If mCONCEPTOSr("PGR1").Capturado = True Then

                mCONCEPTOSr("PGR1").Total = mCONCEPTOSr("PGR1").Cap1

                mTotalGravado = mCONCEPTOSr("PGR1").Total

            Else

                ' Example for a 1500 quincena: in the first period 1500 × 2 + 0 = 3000; in the
                ' second 1500 × 1 + 1500 = 3000. Both periods therefore project the same month
                ' base.
                mTotalGravado = (mCONCEPTOSr("PGR1").Total * mMESESr) + mANUALESr("PGR1").AcumuladoMensual

            End If

            mTotalGravado += mCONCEPTOSr("PSGR").Total

            ' The positive test reads PGR1 after a possible capture override, so a captured zero
            ' clears IMP1, CRED and SUBS.
            If mCONCEPTOSr("PGR1").Total > 0 Then

                ' IMP1 uses the GetTablaImpuestos113 row and CRED uses the CuotaFija of the
                ' GetTablaImpuestos115 row.
                mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalGravado)
                mTablaImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalGravado)
                mTablaImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalGravado)
                '--- MODIFICACION 28-FEBRERO-2020
                'APARTADO PARA CONSULTAR VALOR DE CONCEPTO 51,51.1,SUB.EMP(CRED) SI EXISTE CAPTURA U OCUPAR EL VALOR PARA CALCULO


                If mCONCEPTOSr("IMP1").Capturado = True Then
                    mCONCEPTOSr("IMP1").Total = mCONCEPTOSr("IMP1").Cap1
                Else
                    mLimiteInferior = mTablaImpuestos.LimiteInferior
                    mCUOTAFIJA = mTablaImpuestos.CuotaFija
                    mFactor = mTablaImpuestos.Excedente / 100
                    mISR = ((mTotalGravado - mLimiteInferior) * mFactor) + mCUOTAFIJA
                    ' The month's bracket amount minus the IMP1 already accumulated. For example,
                    ' 250 − 0 = 250, which becomes 125 per period when two periods remain.
                    mCONCEPTOSr("IMP1").Total = mISR - mANUALESr("IMP1").AcumuladoMensual
                End If


                If mCONCEPTOSr("CRED").Capturado = True Then
                    mCONCEPTOSr("CRED").Total = mCONCEPTOSr("CRED").Cap1
                Else
                    mCRED = mTablaImpuestos3.CuotaFija
                    mCONCEPTOSr("CRED").Total = mCRED - mANUALESr("CRED").AcumuladoMensual
                End If

                ' Spreading the month remainder evenly makes the last period settle whatever the
                ' earlier ones left, because its mMESESr is 1.
                mCONCEPTOSr("IMP1").Total = mCONCEPTOSr("IMP1").Total / mMESESr
                mCONCEPTOSr("CRED").Total = mCONCEPTOSr("CRED").Total / mMESESr
            Else
                mCONCEPTOSr("IMP1").Total = 0
                mCONCEPTOSr("CRED").Total = 0
                ' SUBS is cleared only in this branch; with a positive base it keeps its value on
                ' entry.
                mCONCEPTOSr("SUBS").Total = 0

            End If

            '-----------------Calcula el 51


            mImpuestoTotal = mCONCEPTOSr("IMP1").Total - mCONCEPTOSr("CRED").Total
            ' Same netting as the day-based variant: a positive result goes to 51, a negative one
            ' to 51A, and an exact zero leaves both unchanged.
            If mImpuestoTotal > 0 Then
                mCONCEPTOSr("51").Total = mImpuestoTotal
                'ATENCIÓN PARA CLIENTE --- QUE REGISTRAN AMBOS IMPUESTOS SOLO PROCESAR EL MAYOR A COBRAR
                mCONCEPTOSr("51A").Total = 0
            Else


                If mImpuestoTotal < 0 Then
                    mCONCEPTOSr("51").Total = 0
                    mCONCEPTOSr("51A").Total = mImpuestoTotal
                End If

            End If

            'Ajuste 23-Enero-2020.
            'Se incremeta validacion para que si en el concepto se captura el 
            'importe  del imp. 51 o impuesto a favor 51.1 se reemplace

            '--- MODIFICACION 28-FEBRERO-2020
            'VALIDAR OPERACIONES SOBRE CAMPO TOTAL 51.1, 51
            If mCONCEPTOSr("51").Capturado = True Then
                ' Captured 51 and 51A are applied last so they override the netting. When both are
                ' captured, 51A is checked second and wins.
                mCONCEPTOSr("51").Total = mCONCEPTOSr("51").Cap1
                mCONCEPTOSr("51A").Total = 0
            End If


            If mCONCEPTOSr("51A").Capturado = True Then
                mCONCEPTOSr("51A").Total = mCONCEPTOSr("51A").Cap1
                mCONCEPTOSr("51").Total = 0
            End If

        Catch ex As Exception
            ' Failures are reported with the worker's Clave and are not rethrown.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADORr.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gravado-day variant for SEMANAL and QUINCENAL periods. The month base adds SueldoDiario for
    ''' the days of the periods still to come. Before month end, IMP1 and CRED are prorated by this
    ''' period's gravado days; at month end (IsMesFin) they settle the full month minus what was
    ''' accumulated. A negative net is withheld before month end and rescaled by days at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '======================================================================
        'Calcula 51 impuesto,51A subsidio
        'proporcional al total de dias subsidiados + proyectar.
        'se calcula con los dias de la nomina
        'fecha   : Dic/08/2006
        'Modifico: Dic/08/2006
        '======================================================================
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mISR As Double
        Dim mCUOTAFIJA As Double
        Dim mCRED As Double

        Dim mFactor As Double
        Dim mTablaImpuestos, mTablaImpuestos2, mTablaImpuestos3 As CLS_TABLAS_IMPUESTOS
        Dim mPERIODOr As CLS_PERIODO
        Dim mLimiteInferior As Double

        Dim eDiasSubsidiados As Double
        Dim eDiasGravadosP As Integer
        Dim ifDiasMes As Integer
        Dim eDiasPeriodos As Double
        Dim eDiasBimestre As Integer
        Dim eDiasPeriodosGravados As Double

        Dim eMESESr As Double
        Dim eTotalGravadoP As Double

        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim uImpuestoTotal As Double

        Try
            mTRABAJADORr = mTRABAJADOR
            mCONCEPTOSr = mCONCEPTOS
            mPERIODOr = mPERIODO
            Dim mANUALESr = mANUALES

            ' Remaining periods including the current one, clamped to at least 1, as in the
            ' period-count variant.
            eMESESr = mPERIODOr.SecuenciasMes - mPERIODOr.SecuenciaActual + 1
            If eMESESr <= 0 Then eMESESr = 1

            'Se buscan los dias a sin subsidio
            ifDiasMes = IIf(mPERIODOr.Categoria = "SEMANAL", 7, 15)

            eDiasSubsidiados = IIf(mPERIODOr.IsMesFin, 0, eMESESr * ifDiasMes)

            If eDiasSubsidiados > 0 Then eDiasSubsidiados -= ifDiasMes

            'Se buscan los dias subsidiados.
            eDiasPeriodos = IIf(mPERIODOr.IsMesFin, 0, eMESESr * ifDiasMes)

            'se buscan los dias totales de los bimestres mes 6
            eDiasBimestre = mPERIODOr.SecuenciasMes * ifDiasMes

            'Se buscan los dias gravados.
            eDiasPeriodosGravados = mCONCEPTOSr("DVIG").Total + _
                                    mCONCEPTOSr("SEPD").Total + _
                                    mCONCEPTOSr("DVAC").Total

            'Se buscan los dias gravados.
            eDiasGravadosP = eDiasPeriodosGravados + _
                                    mANUALESr("DVIG").AcumuladoMensual + _
                                    mANUALESr("SEPD").AcumuladoMensual + _
                                    mANUALESr("DVAC").AcumuladoMensual

            ' A captured PGR1 is the whole base, without the accumulation or the projected future
            ' days.
            If mCONCEPTOSr("PGR1").Capturado = True Then
                mCONCEPTOSr("PGR1").Total = mCONCEPTOSr("PGR1").Cap1

                eTotalGravadoP = mCONCEPTOSr("PGR1").Total
            Else

                ' The month base is current pay, plus accumulated pay, plus SueldoDiario times the
                ' future days. For example, 1500 + 0 + 100 × 15 = 3000.
                eTotalGravadoP = mCONCEPTOSr("PGR1").Total + mANUALESr("PGR1").AcumuladoMensual + (mTRABAJADORr.SueldoDiario * eDiasSubsidiados)
            End If

            eTotalGravadoP += mCONCEPTOSr("PSGR").Total

            If mCONCEPTOSr("PGR1").Total > 0 Then

                ' IMP1 uses the GetTablaImpuestos113 row; CRED uses the CuotaFija of the
                ' GetTablaImpuestos115 row.
                mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(eTotalGravadoP)
                mTablaImpuestos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(eTotalGravadoP)
                mTablaImpuestos3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(eTotalGravadoP)
                'Calculo ISR 
                'APARTADO PARA CONSULTA SI EXISTE CAPTURA SI NO SE CONTINUA CON EL CALCULO

                If mCONCEPTOSr("IMP1").Capturado = True Then

                    mCONCEPTOSr("IMP1").Total = mCONCEPTOSr("IMP1").Cap1
                Else
                    'INICIO
                    mLimiteInferior = mTablaImpuestos.LimiteInferior
                    mCUOTAFIJA = mTablaImpuestos.CUOTAFIJA
                    mFactor = mTablaImpuestos.Excedente / 100
                    ' The bracket amount for the projected month. The category branches below only
                    ' decide which share of it this period takes; a category that is neither
                    ' SEMANAL nor QUINCENAL leaves IMP1 with its value on entry.
                    mISR = ((eTotalGravadoP - mLimiteInferior) * mFactor) + mCUOTAFIJA
                    If mPERIODOr.Categoria = "SEMANAL" Then
                        'Mes semanal
                        If mPERIODOr.IsMesFin Then
                            'de 4  semanas es a la ultima
                            If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                ' With no gravado days at all, in this period or accumulated, IMP1
                                ' is zeroed instead of prorated.
                                mCONCEPTOSr("IMP1").Total = 0
                            Else
                                ' At month end the remainder is settled: the full month amount
                                ' minus the IMP1 already accumulated.
                                mCONCEPTOSr("IMP1").Total = mISR - mANUALESr("IMP1").AcumuladoMensual
                            End If

                        Else
                            If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                mCONCEPTOSr("IMP1").Total = 0
                            Else
                                ' Weekly proration before month end. For example, with
                                ' SecuenciasMes 4 and SecuenciaActual 1, eDiasPeriodos is 28. Then
                                ' (400 − 0) / 28 × 7 gravado days = 100.
                                mCONCEPTOSr("IMP1").Total = ((mISR - mANUALESr("IMP1").AcumuladoMensual) / eDiasPeriodos) * eDiasPeriodosGravados
                            End If
                        End If
                    End If
                    'mes Quincenal
                    If mPERIODOr.Categoria = "QUINCENAL" Then
                        'Mes quincenal
                        If mPERIODOr.IsMesFin Then
                            'Es la ultima
                            If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                mCONCEPTOSr("IMP1").Total = 0
                            Else

                                mCONCEPTOSr("IMP1").Total = mISR - mANUALESr("IMP1").AcumuladoMensual
                            End If
                        Else

                            If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                mCONCEPTOSr("IMP1").Total = 0
                            Else

                                ' The QUINCENAL proration before month end divides mISR itself,
                                ' without subtracting the accumulated IMP1. For example, 250 / 30
                                ' × 15 = 125.
                                mCONCEPTOSr("IMP1").Total = (mISR / eDiasPeriodos) * eDiasPeriodosGravados
                            End If
                        End If
                    End If
                    'FIN
                End If

                'Calculo Subsidio  
                'APARTADO PARA CONSULTAR LA CAPTURA CRED SI EXISTE AMBOS VALOR CUOTAFIJA,CAPTURA SI NO SE APLICA EL CALCULO
                If mCONCEPTOSr("CRED").Capturado = True Then
                    ' A captured CRED replaces the whole credit calculation, including the
                    ' month-end and proration branches.
                    mCONCEPTOSr("CRED").Total = mCONCEPTOSr("CRED").Cap1
                Else
                    'InicioCRED
                    mCRED = mTablaImpuestos3.CuotaFija

                    ' A positive CuotaFija is settled or prorated exactly like IMP1 in the
                    ' matching category branch.
                    If mCRED > 0 Then

                        If mPERIODOr.Categoria = "SEMANAL" Then

                            If mPERIODOr.IsMesFin Then
                                If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                    mCONCEPTOSr("CRED").Total = 0
                                Else
                                    mCONCEPTOSr("CRED").Total = mCRED - mANUALESr("CRED").AcumuladoMensual
                                End If
                            Else
                                If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                    mCONCEPTOSr("CRED").Total = 0
                                Else
                                    ' Weekly credit before month end: (CuotaFija − accumulated
                                    ' CRED) / eDiasPeriodos × this period's gravado days.
                                    mCONCEPTOSr("CRED").Total = ((mCRED - mANUALESr("CRED").AcumuladoMensual) / eDiasPeriodos) * eDiasPeriodosGravados
                                End If
                            End If
                        End If

                        If mPERIODOr.Categoria = "QUINCENAL" Then
                            If mPERIODOr.IsMesFin Then
                                If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                    mCONCEPTOSr("CRED").Total = 0
                                Else
                                    mCONCEPTOSr("CRED").Total = mCRED - mANUALESr("CRED").AcumuladoMensual
                                End If
                            Else
                                If eDiasGravadosP + eDiasPeriodosGravados = 0 Then
                                    mCONCEPTOSr("CRED").Total = 0
                                Else
                                    mCONCEPTOSr("CRED").Total = (mCRED / eDiasPeriodos) * eDiasPeriodosGravados
                                End If
                            End If

                        End If
                    Else
                        ' With no credit in the row, CRED becomes the negative of any positive
                        ' accumulated CRED. For example, accumulated 80 gives −80, which raises
                        ' IMP1 − CRED by 80 at the netting and takes back credit given earlier in
                        ' the month.
                        mCONCEPTOSr("CRED").Total = 0

                        If mANUALESr("CRED").AcumuladoMensual > 0 Then

                            mCONCEPTOSr("CRED").Total = (mANUALESr("CRED").AcumuladoMensual * -1)

                        End If

                    End If

                End If

            Else
                mCONCEPTOSr("IMP1").Total = 0
                mCONCEPTOSr("CRED").Total = 0

            End If

            'Calculo el 51 - 51A
            uImpuestoTotal = mCONCEPTOSr("IMP1").Total - mCONCEPTOSr("CRED").Total
            ' Netting into 51 or 51A; an exact zero leaves both unchanged.
            If uImpuestoTotal > 0 Then
                mCONCEPTOSr("51").Total = uImpuestoTotal
                mCONCEPTOSr("51A").Total = 0
            Else
                If uImpuestoTotal < 0 Then
                    mCONCEPTOSr("51").Total = 0
                    mCONCEPTOSr("51A").Total = uImpuestoTotal
                End If
            End If

            'APARTADO PARA EVITAR PROCESAR EL 51A
            'CONDICION  CON LECTURA DE CONCEPTO 51A CUANDO YA SE TRATA DE OTROS PERIODOS 02,03,04,05
            If Not mPERIODOr.IsMesFin And mCONCEPTOSr("51A").Total <> 0 Then
                ' Before month end a negative net is not paid. 51 and 51A are cleared and CRED is
                ' set equal to IMP1 so the two cancel in later use.
                mCONCEPTOSr("51").Total = 0
                mCONCEPTOSr("51A").Total = 0
                mCONCEPTOSr("CRED").Total = mCONCEPTOSr("IMP1").Total
            End If

            ' At month end a negative 51A is rescaled by the gravado days over all the month's
            ' days. For example, with QUINCENAL and SecuenciasMes 2, eDiasBimestre is 30, and −60
            ' with 10 accumulated plus 15 current days gives −60 / 30 × 25 = −50.
            If mPERIODOr.IsMesFin And mCONCEPTOSr("51A").Total < 0 Then
                mCONCEPTOSr("51A").Total = mCONCEPTOSr("51A").Total / eDiasBimestre * (mANUALESr("DVIG").AcumuladoMensual + mANUALESr("SEPD").AcumuladoMensual + eDiasPeriodosGravados)
            End If


            'Ajuste 23-Enero-2020.
            'Se incremeta validacion para que si en el concepto se captura el 
            'importe  del imp. 51 o impuesto a favor 51-1 se reemplace

            '--- MODIFICACION 28-FEBRERO-2020
            'VALIDAR OPERACIONES SOBRE CAMPO TOTAL 51.1, 51
            If mCONCEPTOSr("51").Capturado = True Then

                ' Captured overrides for 51 and 51A run after the month-end adjustments, so they
                ' replace the rescaled values as well.
                mCONCEPTOSr("51").Total = mCONCEPTOSr("51").Cap1
                mCONCEPTOSr("51A").Total = 0

            End If

            If mCONCEPTOSr("51A").Capturado = True Then
                mCONCEPTOSr("51A").Total = mCONCEPTOSr("51A").Cap1
                mCONCEPTOSr("51").Total = 0

            End If


        Catch ex As Exception
            ' Failures are reported with the worker's Clave; there is no rollback of concepts
            ' already written.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADORr.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Per-period table variant with no projection or month accumulation. IMP1 and CRED come from
    ''' CLS_IMPUESTOS using the table named in the period's Tabla_Ispt, applied to this period's
    ''' PGR1 alone. PSGR is not added here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '======================================================================
        'Calcula 51 impuesto,51A subsidio
        'se calcula con los dias de la nomina
        'fecha   : Sep/02/2006
        'Modifico: 16/DIc/2011

        'Se calcula el impuesto con las tablas
        '======================================================================
        Dim mGravado As Double
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mISR, mCRED As Double
        Dim mPERIODOr As CLS_PERIODO


        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim mImpuestoTotal As Double

        Try
            mTRABAJADORr = mTRABAJADOR
            mCONCEPTOSr = mCONCEPTOS
            mPERIODOr = mPERIODO

            '*****************15/12/2011********************
            '*************Ispt segun tablas*****************

            mGravado = mCONCEPTOSr("PGR1").Total

            ' Presetting both to zero means a zero or negative PGR1 writes zero to IMP1 and CRED
            ' instead of leaving old values.
            mISR = 0
            mCRED = 0

            If mGravado > 0 Then

                ' The table name is trimmed of surrounding spaces before the lookup.
                mISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravado)
                mCRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravado)

            End If

            ' Both are written before the capture checks so that a captured Cap1 replaces the
            ' table results.
            mCONCEPTOSr("IMP1").Total = mISR
            mCONCEPTOSr("CRED").Total = mCRED


            'Ajuste 23-Enero-2020.
            'Se incremeta validacion para que si en el concepto se captura el 
            'importe  del imp. 51 o impuesto a favor 51-1 o CRED se reemplace

            If mCONCEPTOSr("IMP1").Capturado = True Then
                mCONCEPTOSr("IMP1").Total = mCONCEPTOSr("IMP1").Cap1
            End If


            If mCONCEPTOSr("CRED").Capturado = True Then
                mCONCEPTOSr("CRED").Total = mCONCEPTOSr("CRED").Cap1
            End If


            'Calculo el 51 - 51A
            mImpuestoTotal = mCONCEPTOSr("IMP1").Total - mCONCEPTOSr("CRED").Total

            ' Netting into 51 or 51A as in the other variants; an exact zero writes neither.
            If mImpuestoTotal > 0 Then
                mCONCEPTOSr("51").Total = mImpuestoTotal
                mCONCEPTOSr("51A").Total = 0

            Else

                If mImpuestoTotal < 0 Then
                    mCONCEPTOSr("51").Total = 0
                    mCONCEPTOSr("51A").Total = mImpuestoTotal
                End If

            End If

            'Ajuste 23-Enero-2020.
            'Se incremeta validacion para que si en el concepto se captura el 
            'importe  del imp. 51 o impuesto a favor 51-1 se reemplace

            If mCONCEPTOSr("51").Capturado = True Then

                ' Captured 51 then captured 51A are applied last; when both are captured, 51A wins
                ' and 51 ends at zero.
                mCONCEPTOSr("51").Total = mCONCEPTOSr("51").Cap1
                mCONCEPTOSr("51A").Total = 0

            End If

            If mCONCEPTOSr("51A").Capturado = True Then

                mCONCEPTOSr("51A").Total = mCONCEPTOSr("51A").Cap1
                mCONCEPTOSr("51").Total = 0

            End If

        Catch ex As Exception
            ' The message names this method and the worker's Clave.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADORr.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 51C is not computed here. A captured Cap1 becomes its Total, otherwise the Total is left as
    ''' it was. Its Exento and Gravado are always reset to zero.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '12/mAR/2011 
        ' Calculo Isr por Indemnizacion   
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                ' The reset runs whether or not 51C was captured.
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same handling as 51C applied to 51D. A captured Cap1 becomes the Total, and Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '12/mAR/2011 
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes 51B from concepts 30, 21 and 29 whose Reglamento is 86. Each amount is turned into
    ''' a 30-day share, and the increase in ISPT from CalculoReglamento113_ when that share is added
    ''' to 30 days of salary gives an effective rate. That rate is applied to the full amount. No
    ''' return value is assigned.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '11/mar/11
        'Calcula el campo 51B (Exento) segun el reglamento articulo 86
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mSUEDIAL As Double

        Dim mTotalExento51B As Double
        Dim mTotalExento21 As Double
        Dim mTotalExento29 As Double
        Dim mDias30 As Integer
        Dim mDias29, mDias21 As Double
        Dim li86AnuExe51B As New CLS_IMPUESTOS
        Dim li86AnuExesin30 As New CLS_IMPUESTOS
        Dim li86AnuExecon30 As New CLS_IMPUESTOS

        Dim mTotalPesosExento51B30 As Double
        Dim mTotalPesosExento21 As Double
        Dim mTotalPesosExento29 As Double
        Dim G86DiasExento51B As Double
        Dim G86SuediaAcumuladoAnual51B As Double
        Dim mIsprag171 As Double
        Dim mIsprag181 As Double
        Dim lIsprag181 As Double
        Dim lIsprag191 As Double
        Dim lIsprag201 As Double
        Dim mIsprag301 As Double

        Try
            mCONCEPTOSr = mCONCEPTOS

            mDias30 = 30
            ' A 30-day salary used as the baseline for every comparison. For example, SueldoDiario
            ' 200 gives 6000. li86AnuExesin30 is computed once from it and reused for concepts 30,
            ' 21 and 29.
            mSUEDIAL = mTRABAJADOR.SueldoDiario * mDias30

            ' como primer paso se calcula el la tabla del reglamento articulo 113 para el suelo diario por 30 dias
            li86AnuExesin30.CalculoReglamento113_(mSUEDIAL)

            ' Precedence for concept 30: a captured 51B Cap1 comes first. Next is a captured 51D
            ' whose Cap3 is 1, which supplies its Cap1. Otherwise the amount is computed. A
            ' captured 51D with any other Cap3 leaves this part at zero.
            If mCONCEPTOSr("30").Reglamento = 86 Then
                If mCONCEPTOSr("51B").Capturado Then
                    mTotalExento51B = mCONCEPTOSr("51B").Cap1
                Else
                    If mCONCEPTOSr("51D").Capturado Then
                        If mCONCEPTOSr("51D").Cap3 = 1 Then
                            mTotalExento51B = mCONCEPTOSr("51D").Cap1
                        End If
                    Else
                        ' Worked case: 30 Total 7300 with EX30 0 gives 7300. Its share is 7300 /
                        ' 365 × 30 = 600, and the salary plus share is 6600. An ISPT rise of 120
                        ' gives a rate of 120 / 600 = 0.2, and 7300 × 0.2 = 1460.
                        mTotalPesosExento51B30 = mCONCEPTOSr("30").Total - mCONCEPTOSr("EX30").Total
                        'de la diferencia se proporciona el % de los dias correspondientes
                        G86DiasExento51B = mTotalPesosExento51B30 / 365 * mDias30
                        'ahora se anualiza el suedio diario y se le anexa el resultado mensual al suedio acumulado
                        G86SuediaAcumuladoAnual51B = (mSUEDIAL + G86DiasExento51B)
                        'se llama a la tabla anual para uen el sueldo diario + 7
                        li86AnuExe51B.CalculoReglamento113_(G86SuediaAcumuladoAnual51B)
                        mIsprag171 = li86AnuExe51B.ISPT - li86AnuExesin30.ISPT
                        ' The zero check avoids dividing by a zero share when concept 30 has no
                        ' amount above EX30.
                        If G86DiasExento51B <> 0 Then
                            mIsprag181 = mIsprag171 / G86DiasExento51B
                            mTotalExento51B = mTotalPesosExento51B30 * mIsprag181
                        Else
                            mTotalExento51B = 0
                        End If

                    End If
                End If

            Else
                mTotalExento51B = 0
            End If

            ''APARTADO ESCUCHA EXENTO(21)
            If mCONCEPTOSr("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps as concept 30, using its Total minus EX21.
                mDias21 = mCONCEPTOSr("21").Total - mCONCEPTOSr("EX21").Total
                mTotalPesosExento21 = mDias21 / 365 * mDias30
                mIsprag301 = (mSUEDIAL + mTotalPesosExento21)
                ' se llama a la tabla anual para uen el sueldo diario + 7
                li86AnuExecon30.CalculoReglamento113_(mIsprag301)
                ' li86AnuExecon30 is shared by concepts 21 and 29. Each ISPT is read right after
                ' its own CalculoReglamento113_ call, so the two results do not mix.
                lIsprag181 = li86AnuExecon30.ISPT - li86AnuExesin30.ISPT

                If mTotalPesosExento21 <> 0 Then
                    lIsprag191 = lIsprag181 / mTotalPesosExento21
                    mTotalExento21 = mDias21 * lIsprag191

                Else
                    mTotalExento21 = 0

                End If
            Else
                mTotalExento21 = 0
            End If

            ''APARTADO ESCUCHA EXENTO((29))
            If mCONCEPTOSr("29").Reglamento = 86 Then
                ' Concept 29 uses its whole Total; unlike 30 and 21, no exempt concept is
                ' subtracted.
                mDias29 = mCONCEPTOSr("29").Total
                mTotalPesosExento29 = mDias29 / 365 * mDias30
                mIsprag301 = (mSUEDIAL + mTotalPesosExento29)
                ' se llama a la tabla anual para uen el sueldo diario + 7
                li86AnuExecon30.CalculoReglamento113_(mIsprag301)
                lIsprag191 = li86AnuExecon30.ISPT - li86AnuExesin30.ISPT

                If mTotalPesosExento29 <> 0 Then
                    lIsprag201 = lIsprag191 / mTotalPesosExento29
                    mTotalExento29 = mDias29 * lIsprag201

                Else
                    mTotalExento29 = 0

                End If

            Else
                mTotalExento29 = 0
            End If

            ' A captured 51B prevails. Otherwise the three parts are summed and a negative sum is
            ' clamped to zero.
            If mCONCEPTOSr("51B").Capturado Then
                mCONCEPTOSr("51B").Total = mCONCEPTOSr("51B").Cap1
            Else
                mCONCEPTOSr("51B").Total = mTotalExento51B + mTotalExento21 + mTotalExento29
                If mCONCEPTOSr("51B").Total < 0 Then
                    mCONCEPTOSr("51B").Total = 0
                End If
            End If

            ' For periods marked IsEspecial but not IsEspecial2, 51A, 51, IMP1 and CRED are all
            ' cleared. If this runs after a d_51_ISPT variant, their results are discarded.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                'Ajuste de aguinaldo.
                'Se deja todo sin impuesto.
                mCONCEPTOSr("51A").Total = 0
                mCONCEPTOSr("51").Total = 0
                mCONCEPTOSr("IMP1").Total = 0
                mCONCEPTOSr("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles 51D only when it is captured. A Cap3 of 0 copies Cap1 into Total, and any other Cap3
    ''' sets Total to 0.01. When 51D is not captured, its Total is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '16/Dic2011   
        ' Calcula el retroactivo del ajuste anual   
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' The concept is fetched once into a local variable so the With block can read and
            ' write it directly.
            mCONCEPTO = mCONCEPTOS("51D")
            With mCONCEPTO

                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)


        End Try

    End Function


End Class
