' Computes withholding amounts for one worker and one payroll period by writing the Total of named
' concepts inside the concept collection it is given. None of the methods return a value. Each
' reads current-period values from mCONCEPTOS, and the first two also read month-to-date figures
' from mANUALES through AcumuladoMensual. Most of them look up tax table rows from
' CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, net IMP1 against CRED (and SUBS in one variant), and
' split the result into 51 when positive or 51A when negative. Captured values then override the
' computed ones, taking the first nonzero of Cap1, Cap2 and Cap3. Errors are shown in a message
' box, and any totals already written before the failure stay in the collection.
Option Strict Off
Imports System.Math
Imports LORVAVEX.DOMINIO
Imports LORVAVEX.LOGICA
Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

#Region "REGIMEN 07 SUELDOS, SALARIOS Y DEMAS PRESTACIONES LABORALES "

    ''' <summary>
    ''' Month-to-date ISR: builds a monthly taxable base from PGR1 and PSGR, gets IMP1 and CRED from
    ''' the 113 and 115 rows, nets them into 51 or 51A, then applies month-end corrections for PERC
    ''' and Aplica_Dev_ISR before the manual overrides. Results live only in mCONCEPTOS; the
    ''' function returns Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOc As CLS_PERIODO
        Dim mANUALESc As CLS_COLLECTION_CONCEPTOS
        Dim MyTable As DataTable
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim SubsidioEmpleoEstimado As Double
        Dim ISR As Double
        Dim ISR_CreditoSalario As Double
        Dim Subsidio As Double
        Try
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO
            mANUALESc = mANUALES
            Dim ISR_Ajustado As Double
            Dim SueldosSpd As Double
            Dim IngresoGravable As Double
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta 'Proyectamos para un mes de 30 dias
            Dim Acumuladoingravables_F_Quincena As Double
            Dim AcumuladoGravables_F_Mensual_ As Double
            Dim Acumuladoingravables_F_Mensual As Double
            ' SueldosSpd holds this period's day concepts, and AcumuladoGravables_F_Mensual_ holds
            ' the same kinds already accumulated this month (DIASC and SEPD are not included
            ' there). Their sum is the number of days the month has covered so far, and it is used
            ' to scale the projection both ways.
            SueldosSpd = mCONCEPTOSc.Item("DVIG").Total + mCONCEPTOSc.Item("DPEND").Total + mCONCEPTOSc.Item("DVAC").Total + mCONCEPTOSc.Item("DIASC").Total + mCONCEPTOSc.Item("SEPD").Total ' acumulado en nomina de quencena
            AcumuladoGravables_F_Mensual_ = mANUALESc.Item("DVIG").AcumuladoMensual + mANUALESc.Item("DPEND").AcumuladoMensual + mANUALESc.Item("DVAC").AcumuladoMensual
            Acumuladoingravables_F_Mensual = SueldosSpd + AcumuladoGravables_F_Mensual_
            ' The whole tax block runs only when the current PGR1 is positive; otherwise IMP1,
            ' SUBS and CRED are cleared in the Else branch.
            If mCONCEPTOSc.Item("PGR1").Total > 0 Then
                If mPERIODOc.IsMesFin Then ' sumamos todas las quincenas , ya que solo se toma en cuenta para la nomina de FIN DE MES
                    ' At month end the base is the real monthly taxable amount. Earlier in the
                    ' month it is projected to a full month, e.g. 6000 taxable over 15 days with
                    ' DiasProyecta 30 gives 6000 / 15 * 30 = 12000. Either way it is 0 when the
                    ' period has no days.
                    Acumuladoingravables_F_Quincena = IIf(SueldosSpd > 0, mANUALESc.Item("PGR1").AcumuladoMensual + mCONCEPTOSc.Item("PGR1").Total + mANUALESc.Item("PSGR").AcumuladoMensual + mCONCEPTOSc.Item("PSGR").Total, 0)
                Else
                    'proyecta para un mes
                    Acumuladoingravables_F_Quincena = IIf(SueldosSpd > 0, ((mANUALESc.Item("PGR1").AcumuladoMensual + mCONCEPTOSc.Item("PGR1").Total + mANUALESc.Item("PSGR").AcumuladoMensual + mCONCEPTOSc.Item("PSGR").Total) / Acumuladoingravables_F_Mensual) * DiasProyecta, 0)
                End If
                ' A nonzero PGR1 cap replaces both the concept total and the base, without the
                ' projection. Mid-month, the captured amount is therefore taken as the monthly
                ' base as it stands.
                If mCONCEPTOSc.Item("PGR1").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap1
                    Acumuladoingravables_F_Quincena = mCONCEPTOSc.Item("PGR1").Total
                ElseIf mCONCEPTOSc.Item("PGR1").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap2
                    Acumuladoingravables_F_Quincena = mCONCEPTOSc.Item("PGR1").Total
                ElseIf mCONCEPTOSc.Item("PGR1").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap3
                    Acumuladoingravables_F_Quincena = mCONCEPTOSc.Item("PGR1").Total
                End If
                ' The base selects one bracket row in each table. IMP1 uses the 113 row and CRED
                ' uses the CuotaFija of the 115 row.
                Dim TABLACONCEPTO113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Acumuladoingravables_F_Quincena) 'para leer en el error
                Dim TABLACONCEPTO114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Acumuladoingravables_F_Quincena) 'para leer en el error
                Dim TABLACONCEPTO115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Acumuladoingravables_F_Quincena) 'para leer en el error
                'CALCULA ISR
                LimiteInferior = TABLACONCEPTO113.LimiteInferior
                CuotaFija = TABLACONCEPTO113.CuotaFija
                Excedente = TABLACONCEPTO113.Excedente / 100
                ' Bracket formula, e.g. base 12000, LimiteInferior 10000, Excedente 20 (0.20),
                ' CuotaFija 1000 gives (2000 * 0.20) + 1000 = 1400 for the month.
                ISR = ((Acumuladoingravables_F_Quincena - LimiteInferior) * Excedente) + CuotaFija
                ' At month end only the part not yet withheld this month is due. Mid-month the
                ' monthly tax is scaled to the days covered, e.g. 1400 / 30 * 15 = 700, before the
                ' accumulated IMP1 is subtracted.
                If mPERIODOc.IsMesFin Then
                    ISR = ISR - mANUALESc.Item("IMP1").AcumuladoMensual
                Else
                    ISR = (ISR / DiasProyecta) * Acumuladoingravables_F_Mensual
                    ISR = ISR - mANUALESc.Item("IMP1").AcumuladoMensual
                End If
                ' The computed IMP1 stays unless IMP1 is Capturado and has a nonzero cap. A
                ' captured IMP1 whose caps are all zero keeps the computed value.
                mCONCEPTOSc.Item("IMP1").Total = ISR
                If mCONCEPTOSc.Item("IMP1").Capturado Then
                    If mCONCEPTOSc.Item("IMP1").Cap1 <> 0 Then
                        mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap1
                    ElseIf mCONCEPTOSc.Item("IMP1").Cap2 <> 0 Then
                        mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap2
                    ElseIf mCONCEPTOSc.Item("IMP1").Cap3 <> 0 Then
                        mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap3
                    End If
                End If
                ' SUBS is forced to zero in this variant, so the net below is effectively IMP1
                ' minus CRED.
                mCONCEPTOSc.Item("SUBS").Total = 0
                ' CRED is the fixed amount of the 115 row for the same monthly base. At month end
                ' the CRED already accumulated this month is subtracted.
                ISR_CreditoSalario = TABLACONCEPTO115.CuotaFija
                If mPERIODOc.IsMesFin Then
                    ISR_CreditoSalario = ISR_CreditoSalario - mANUALESc.Item("CRED").AcumuladoMensual
                Else
                    ' Outside month end the credit is scaled back to the days so far, then the
                    ' accumulated CRED is subtracted, as for IMP1.
                    ISR_CreditoSalario = (ISR_CreditoSalario / DiasProyecta) * Acumuladoingravables_F_Mensual
                    ISR_CreditoSalario = ISR_CreditoSalario - mANUALESc.Item("CRED").AcumuladoMensual
                End If
                mCONCEPTOSc.Item("CRED").Total = ISR_CreditoSalario
                ' Unlike IMP1, CRED caps apply whenever they are nonzero, even when CRED is not
                ' Capturado.
                If mCONCEPTOSc.Item("CRED").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap1
                ElseIf mCONCEPTOSc.Item("CRED").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap2
                ElseIf mCONCEPTOSc.Item("CRED").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap3
                End If
            Else
                mCONCEPTOSc.Item("IMP1").Total = 0
                mCONCEPTOSc.Item("SUBS").Total = 0
                mCONCEPTOSc.Item("CRED").Total = 0
            End If
            ' Positive nets go to 51 and negative nets to 51A, e.g. IMP1 700 and CRED 200 give 51
            ' = 500 and 51A = 0. A net of exactly zero matches neither branch, so 51 and 51A keep
            ' whatever totals they already had.
            ISR_Ajustado = mCONCEPTOSc.Item("IMP1").Total - (mCONCEPTOSc.Item("SUBS").Total + mCONCEPTOSc.Item("CRED").Total)
            If ISR_Ajustado > 0 Then
                mCONCEPTOSc.Item("51").Total = ISR_Ajustado
                mCONCEPTOSc.Item("51A").Total = 0
            ElseIf ISR_Ajustado < 0 Then
                mCONCEPTOSc.Item("51").Total = 0
                mCONCEPTOSc.Item("51A").Total = ISR_Ajustado
            End If
            'REVISAMOS QUE PASA CUANDO LOS PERCEPCIONES POR INCAPACIDADES SON MAYORES EL ISR
            If mPERIODOc.IsMesFin = False And mCONCEPTOSc.Item("IMP1").Total < 0 And mCONCEPTOSc.Item("CRED").Total = 0 Then
                ' Mid-month, a negative IMP1 with no CRED produces neither a charge nor a refund.
                mCONCEPTOSc.Item("51").Total = 0
                mCONCEPTOSc.Item("51A").Total = 0
            End If
            'SOLO A FIN DE MES
            'SI AL FIN DEL MES EL TOTAL DE ISR ES MENOR A CERO AGARRAMOS EL TOTAL Y LO SALIMOS PATA SU VARIACION DE ACUERDO CON SUS DIAS INCAPACIDADES
            If mPERIODOc.IsMesFin And mCONCEPTOSc.Item("51A").Total < 0 Then
                ' The negative month-end 51A is scaled by the days worked in the month, e.g. -300
                ' / 30 * (10 prior DVIG + 5 current days) = -150. A nonzero result clears 51 so
                ' the two never both hold amounts.
                mCONCEPTOSc.Item("51A").Total = (mCONCEPTOSc.Item("51A").Total / DiasProyecta) * (mANUALESc.Item("DVIG").AcumuladoMensual + SueldosSpd)
                If Not mCONCEPTOSc.Item("51A").Total = 0 Then
                    mCONCEPTOSc.Item("51").Total = 0
                End If
            End If
            'SI TIENE INCAPACIDADES Y HUBIERA UNA DEVOLUCION DE ISR revisamos que proceda a otorgar la devolucion segun los dias incapacidades
            If mPERIODOc.IsMesFin And mCONCEPTOSc.Item("PERC").Total > 0 Then
                ' DiasMes is the length of the calendar month of FechaInicial, e.g. 31 for a
                ' period starting in a 31-day month. MinutosBase collects day counts, both current
                ' and accumulated, used to prorate CRED below.
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
                Dim MinutosBase As Double = 0
                'SUMAMOS TODAS LAS FALTAS MENOS INCAPACIDADES PARA DETERMINAR EL PAGO DE ISR SI ESTE APLICA .
                MinutosBase += mCONCEPTOSc.Item("DVIG").Total + mCONCEPTOSc.Item("SEPD").Total + mCONCEPTOSc.Item("DPEND").Total + mCONCEPTOSc.Item("DVAC").Total
                ' DINCAP is taken as an absolute value, so incapacity days are always subtracted
                ' whether they are stored as negative or positive. E.g. 15 current days minus 2
                ' DAUS minus 3 DINCAP leaves 10.
                MinutosBase -= (mCONCEPTOSc.Item("DAUS").Total + IIf(mCONCEPTOSc.Item("DINCAP").Total < 0, (mCONCEPTOSc.Item("DINCAP").Total * -1), mCONCEPTOSc.Item("DINCAP").Total))
                'SUMAMOS LOS ANTERIORES AL PERIODO
                MinutosBase += mANUALESc.Item("DVIG").AcumuladoMensual + mANUALESc.Item("SEPD").AcumuladoMensual + mANUALESc.Item("DPEND").AcumuladoMensual + mANUALESc.Item("DVAC").AcumuladoMensual
                MinutosBase -= (mANUALESc.Item("DAUS").AcumuladoMensual + IIf(mANUALESc.Item("DINCAP").AcumuladoMensual < 0, (mANUALESc.Item("DINCAP").AcumuladoMensual * -1), mANUALESc.Item("DINCAP").AcumuladoMensual))
                'SI TIENE INCAPACICIDADES Y HAY DEVOLUCION DE ISR
                If mTRABAJADORc.Aplica_Dev_ISR And mCONCEPTOSc.Item("IMP1").Total < 0 Then
                    mCONCEPTOSc.Item("800").Total = (mCONCEPTOSc.Item("IMP1").Total * -1)
                    mCONCEPTOSc.Item("51").Total = 0
                    mCONCEPTOSc.Item("51A").Total = (((mCONCEPTOSc.Item("CRED").Total / DiasMes) * MinutosBase) * -1)
                    If mCONCEPTOSc.Item("PERC").Total <= 0 Then
                        mCONCEPTOSc.Item("IMP1").Total = 0
                        mCONCEPTOSc.Item("CRED").Total = 0
                        mCONCEPTOSc.Item("800").Total = 0
                    End If
                ElseIf Not mTRABAJADORc.Aplica_Dev_ISR And mCONCEPTOSc.Item("IMP1").Total < 0 Then
                    ' A worker without refund eligibility gets no negative ISR at month end, so
                    ' all four concepts are cleared.
                    mCONCEPTOSc.Item("IMP1").Total = 0
                    mCONCEPTOSc.Item("CRED").Total = 0
                    mCONCEPTOSc.Item("51").Total = 0
                    mCONCEPTOSc.Item("51A").Total = 0
                End If
            End If
            ''''''''''''''''''''''CALCULO MANUAL'''''''''''''''''''''''''''
            If mCONCEPTOSc.Item("51").Capturado Then
                mCONCEPTOSc.Item("51A").Total = 0
                If mCONCEPTOSc.Item("51").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap1
                ElseIf mCONCEPTOSc.Item("51").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap2
                ElseIf mCONCEPTOSc.Item("51").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap3
                End If
            End If
            If mCONCEPTOSc.Item("51A").Capturado Then
                mCONCEPTOSc.Item("51").Total = 0
                If mCONCEPTOSc.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap1
                ElseIf mCONCEPTOSc.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap2
                ElseIf mCONCEPTOSc.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The message identifies the worker by Clave. Totals written before the failure are
            ' not rolled back.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spreads the monthly ISR evenly across the payroll sequences left in the month. The base is
    ''' projected from PGR1, and the net result lands in 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOc As CLS_PERIODO
        Dim mANUALESc As CLS_COLLECTION_CONCEPTOS
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim ISR As Double
        Dim ISR_CreditoSalario As Double
        Dim TABLACONCEPTO113 As CLS_TABLAS_IMPUESTOS
        Dim TABLACONCEPTO114 As CLS_TABLAS_IMPUESTOS
        Dim TABLACONCEPTO115 As CLS_TABLAS_IMPUESTOS
        Try
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO
            mANUALESc = mANUALES
            Dim ISR_Ajustado As Double
            ' The current sequence counts as remaining, e.g. SecuenciasMes 2 and SecuenciaActual 1
            ' give 2. The floor of 1 keeps the later divisions from using zero or a negative
            ' number.
            Dim SecuenciasFaltan As Integer = mPERIODOc.SecuenciasMes - mPERIODOc.SecuenciaActual + 1
            Dim AcumuladoMensual As Double
            If SecuenciasFaltan <= 0 Then SecuenciasFaltan = 1
            ' A captured PGR1 uses Cap1 as the full monthly base, even when it is zero. Otherwise
            ' the base is PGR1 times the remaining sequences plus what was accumulated, e.g. 5000
            ' * 2 + 0 = 10000.
            If mCONCEPTOSc.Item("PGR1").Capturado Then
                mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap1
                AcumuladoMensual = mCONCEPTOSc.Item("PGR1").Total
            Else
                AcumuladoMensual = (mCONCEPTOSc.Item("PGR1").Total * SecuenciasFaltan) + mANUALESc.Item("PGR1").AcumuladoMensual
            End If
            ' This checks PGR1 after the capture override, so a captured Cap1 of zero sends
            ' control to the clearing branch.
            If mCONCEPTOSc.Item("PGR1").Total > 0 Then
                '---------- ISR --------
                TABLACONCEPTO113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumuladoMensual) 'para leer en el error
                TABLACONCEPTO114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumuladoMensual) 'para leer en el error
                TABLACONCEPTO115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumuladoMensual) 'para leer en el error
                'ISR
                If mCONCEPTOSc.Item("IMP1").Capturado Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap1
                Else
                    LimiteInferior = TABLACONCEPTO113.LimiteInferior
                    CuotaFija = TABLACONCEPTO113.CuotaFija
                    Excedente = TABLACONCEPTO113.Excedente / 100
                    ISR = ((AcumuladoMensual - LimiteInferior) * Excedente) + CuotaFija
                    ' The monthly tax less the IMP1 already withheld this month is the remainder
                    ' to spread, e.g. 1400 - 0 = 1400.
                    mCONCEPTOSc.Item("IMP1").Total = (ISR - mANUALESc.Item("IMP1").AcumuladoMensual)
                End If
                ' --------------CRED -----------
                If mCONCEPTOSc.Item("CRED").Capturado Then
                    mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap1
                Else
                    ISR_CreditoSalario = TABLACONCEPTO115.CuotaFija
                    mCONCEPTOSc.Item("CRED").Total = (ISR_CreditoSalario - mANUALESc.Item("CRED").AcumuladoMensual)
                End If
                ' The remainder is divided across the remaining sequences, e.g. 1400 / 2 = 700
                ' this period. The division also applies to captured Cap1 values of IMP1 and CRED.
                mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Total / SecuenciasFaltan
                mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Total / SecuenciasFaltan
            Else
                mCONCEPTOSc.Item("IMP1").Total = 0
                mCONCEPTOSc.Item("CRED").Total = 0
                mCONCEPTOSc.Item("SUBS").Total = 0
            End If
            ' SUBS is not part of this net. A net of zero leaves 51 and 51A unchanged.
            ISR_Ajustado = mCONCEPTOSc.Item("IMP1").Total - mCONCEPTOSc.Item("CRED").Total
            If ISR_Ajustado > 0 Then
                mCONCEPTOSc.Item("51").Total = ISR_Ajustado
                mCONCEPTOSc.Item("51A").Total = 0
            ElseIf ISR_Ajustado < 0 Then
                mCONCEPTOSc.Item("51").Total = 0
                mCONCEPTOSc.Item("51A").Total = ISR_Ajustado
            End If
            ' Here the captured concept is zeroed on the other side after its own cap is applied.
            ' As in d_51_ISPT_, a captured 51A is processed last and wins.
            If mCONCEPTOSc.Item("51").Capturado Then
                If mCONCEPTOSc.Item("51").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap1
                ElseIf mCONCEPTOSc.Item("51").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap2
                ElseIf mCONCEPTOSc.Item("51").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap3
                End If
                mCONCEPTOSc.Item("51A").Total = 0
            End If
            If mCONCEPTOSc.Item("51A").Capturado Then
                If mCONCEPTOSc.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap1
                ElseIf mCONCEPTOSc.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap2
                ElseIf mCONCEPTOSc.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap3
                End If
                mCONCEPTOSc.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaIncisoCMixto with the caller's Operacion.
    ''' The error message does not include the worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Per-period ISR with no monthly accumulation: projects this period's taxable income to a
    ''' month, applies the 113, 114 and 115 rows, and scales IMP1, SUBS, SUBN and CRED back to the
    ''' period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOc As CLS_PERIODO
        Dim MyTable As DataTable
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim LimiteInferiorSubsidio As Double
        Dim CuotaFijaSubsidio As Double
        Dim ExcedenteSubsidio As Double
        Dim SubsidioEmpleoEstimado As Double
        Dim ISR As Double
        Dim ISR_CreditoSalario As Double
        Dim Subsidio As Double
        Try
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO
            Dim ISR_Ajustado As Double
            Dim SueldosSpd As Double
            Dim IngresoGravable As Double
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta 'Proyectamos para un mes de 30 dias
            ' The fixed literal replaces the value just read from gPARAMS02, so the parameter has
            ' no effect in this method.
            DiasProyecta = 30.4166
            SueldosSpd = mCONCEPTOSc.Item("DVIG").Total + mCONCEPTOSc.Item("DVAC").Total + mCONCEPTOSc.Item("DPEND").Total
            ' E.g. PGR1 3000 over 15 days gives 3000 / 15 * 30.4166 = 6083.32 as the monthly base.
            ' Caps on PGR1 apply even when PGR1 is not Capturado, and the base is then recomputed
            ' from the cap.
            IngresoGravable = (mCONCEPTOSc.Item("PGR1").Total / SueldosSpd) * DiasProyecta
            If mCONCEPTOSc.Item("PGR1").Cap1 <> 0 Then
                mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap1
                IngresoGravable = (mCONCEPTOSc.Item("PGR1").Total / SueldosSpd) * DiasProyecta
            ElseIf mCONCEPTOSc.Item("PGR1").Cap2 <> 0 Then
                mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap2
                IngresoGravable = (mCONCEPTOSc.Item("PGR1").Total / SueldosSpd) * DiasProyecta
            ElseIf mCONCEPTOSc.Item("PGR1").Cap3 <> 0 Then
                mCONCEPTOSc.Item("PGR1").Total = mCONCEPTOSc.Item("PGR1").Cap3
                IngresoGravable = (mCONCEPTOSc.Item("PGR1").Total / SueldosSpd) * DiasProyecta
            End If
            ' Double division by zero yields Infinity or NaN rather than an exception. The base is
            ' reset here when there are no days, before any table lookup.
            If SueldosSpd = 0 Then IngresoGravable = 0
            Dim TABLACONCEPTO113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IngresoGravable) 'para leer en el error
            Dim TABLACONCEPTO114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IngresoGravable) 'para leer en el error
            Dim TABLACONCEPTO115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IngresoGravable) 'para leer en el error
            'CALCULAMOS ISR
            LimiteInferior = TABLACONCEPTO113.LimiteInferior
            CuotaFija = TABLACONCEPTO113.CuotaFija
            Excedente = TABLACONCEPTO113.Excedente / 100
            ISR = ((IngresoGravable - LimiteInferior) * Excedente) + CuotaFija
            ' The monthly tax is brought back to the period, e.g. 1000 / 30.4166 * 15 is about
            ' 493.
            mCONCEPTOSc.Item("IMP1").Total = (ISR / DiasProyecta) * SueldosSpd
            If mCONCEPTOSc.Item("IMP1").Capturado Then
                If mCONCEPTOSc.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap1
                ElseIf mCONCEPTOSc.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap2
                ElseIf mCONCEPTOSc.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("IMP1").Total = mCONCEPTOSc.Item("IMP1").Cap3
                End If
            End If
            'CALCULO DE SUBSIDIO  
            LimiteInferiorSubsidio = TABLACONCEPTO114.LimiteInferior
            CuotaFijaSubsidio = TABLACONCEPTO114.CuotaFija
            ExcedenteSubsidio = TABLACONCEPTO114.Excedente / 100
            ' The subsidy multiplies the excess over the 114 lower limit by both the 113 rate and
            ' the 114 rate, then adds the 114 fixed amount and applies FactorSubcidio. SUBS is
            ' that factored share scaled to the period's days.
            SubsidioEmpleoEstimado = (((IngresoGravable - LimiteInferiorSubsidio) * Excedente * ExcedenteSubsidio) + CuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            mCONCEPTOSc.Item("SUBS").Total = (SubsidioEmpleoEstimado / DiasProyecta) * SueldosSpd
            ' SUBN is the remainder not covered by the factor, so SUBS plus SUBN equals the full
            ' subsidy for the period. E.g. a full 100 with factor 0.6 splits into 60 and 40 before
            ' the day scaling.
            Dim SubsidioNominaQuincena As Double = (((IngresoGravable - LimiteInferiorSubsidio) * Excedente * ExcedenteSubsidio) + CuotaFijaSubsidio) - SubsidioEmpleoEstimado
            mCONCEPTOSc.Item("SUBN").Total = (SubsidioNominaQuincena / DiasProyecta) * SueldosSpd
            ISR_CreditoSalario = TABLACONCEPTO115.CuotaFija
            mCONCEPTOSc.Item("CRED").Total = (ISR_CreditoSalario / DiasProyecta) * SueldosSpd
            If mCONCEPTOSc.Item("CRED").Cap1 <> 0 Then
                mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap1
            ElseIf mCONCEPTOSc.Item("CRED").Cap2 <> 0 Then
                mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap2
            ElseIf mCONCEPTOSc.Item("CRED").Cap3 <> 0 Then
                mCONCEPTOSc.Item("CRED").Total = mCONCEPTOSc.Item("CRED").Cap3
            End If
            ' This variant subtracts SUBS as well as CRED. A net of zero takes the Else branch,
            ' which sets both 51 and 51A to zero.
            ISR_Ajustado = mCONCEPTOSc.Item("IMP1").Total - (mCONCEPTOSc.Item("SUBS").Total + mCONCEPTOSc.Item("CRED").Total)
            If ISR_Ajustado > 0 Then
                mCONCEPTOSc.Item("51").Total = ISR_Ajustado
                mCONCEPTOSc.Item("51A").Total = 0
            Else
                mCONCEPTOSc.Item("51").Total = 0
                mCONCEPTOSc.Item("51A").Total = ISR_Ajustado
            End If
            If mCONCEPTOSc.Item("51").Capturado Then
                If mCONCEPTOSc.Item("51").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap1
                ElseIf mCONCEPTOSc.Item("51").Cap2 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap2
                ElseIf mCONCEPTOSc.Item("51").Cap3 <> 0 Then
                    mCONCEPTOSc.Item("51").Total = mCONCEPTOSc.Item("51").Cap3
                End If
            End If
            ' 51A caps are applied whenever they are nonzero, without a Capturado check and
            ' without clearing 51. 51 caps apply only when 51 is Capturado.
            If mCONCEPTOSc.Item("51A").Cap1 <> 0 Then
                mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap1
            ElseIf mCONCEPTOSc.Item("51A").Cap2 <> 0 Then
                mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap2
            ElseIf mCONCEPTOSc.Item("51A").Cap3 <> 0 Then
                mCONCEPTOSc.Item("51A").Total = mCONCEPTOSc.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Marginal-rate ISR for concepts 30, 21 and 24 when their Reglamento is 86, summed into 51B.
    ''' Each payment's monthly share is added to the salary base, and the tax increase that share
    ''' causes gives a rate, which is then applied to the whole payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim TotalIngresosDiarios As Double
        Dim DiasProyecta As Integer
        Dim APagar30 As Double
        Dim APagar21 As Double
        Dim APagar24 As Double
        Dim MiRAte30 As Double
        Dim MiRAte21 As Double
        Dim MiRAte24 As Double
        Dim TotalIngresos30 As Double
        Dim TotalIngresos21 As Double
        Dim TotalIngresos24 As Double
        Dim impISR30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim impISR30B As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim impISR21B As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim DiferenciaISR As Double

        Dim RateISR As Double
        Dim ISR30 As Double
        Dim ISR21 As Double
        Dim ISR24 As Double
        Try
            mCONCEPTOSc = mCONCEPTOS
            ' The value is stored in an Integer here, so any fractional day count is rounded.
            DiasProyecta = gPARAMS02.DiasProyecta

            TotalIngresosDiarios = mTRABAJADOR.SueldoDiario * DiasProyecta

            ' impISR30 holds the tax on salary alone. The 30, 21 and 24 calculations all measure
            ' their tax difference against it.
            impISR30.CalculoReglamento113SinSubsEmp_(TotalIngresosDiarios)

            'v2.2.4.19 no tomar en cuenta los ingresos exentos para calcular el cpmpnsatorio
            If mCONCEPTOSc.Item("30").Reglamento = 86 And mCONCEPTOSc.Item("30").Total <> 0 Then
                ' A captured 51B replaces the computed part for each of 30, 21 and 24 that
                ' applies, and its Cap1 is counted only once at the total.
                If mCONCEPTOSc.Item("51B").Capturado Then
                    ISR30 = mCONCEPTOSc.Item("51B").Cap1
                Else
                    ' E.g. APagar30 3650 with DiasProyecta 30 gives a monthly share of 300. If the
                    ' base tax is 1000 and the tax on base plus 300 is 1060, the rate is 60 / 300
                    ' = 0.2, and ISR30 = 3650 * 0.2 = 730.
                    APagar30 = mCONCEPTOSc.Item("30").Total - mCONCEPTOSc.Item("EX30").Total
                    MiRAte30 = (APagar30 / 365) * DiasProyecta
                    TotalIngresos30 = TotalIngresosDiarios + MiRAte30
                    impISR30B.CalculoReglamento113SinSubsEmp_(TotalIngresos30)
                    DiferenciaISR = impISR30B.ISPT - impISR30.ISPT
                    If Not MiRAte30 = 0 Then
                        RateISR = DiferenciaISR / MiRAte30
                        ISR30 = APagar30 * RateISR
                    Else
                        ISR30 = 0
                    End If

                    'v2.2.4.18 Si las incapacidades con cg por Riesgo de trabajo 890z
                    'o sin cg por enfermedad general 590z son cero verificamos si existe aun el pgr2 si es cero todo cero
                    'pero si solo el pgr2 tiene valor entonces el isr al limite es pendiente por que la prima puede camibar mensualmente
                    'generando un costo indirecto que no se analizo
                    If mCONCEPTOSc.Item("890Z").Cap1 = 0 And mCONCEPTOSc.Item("590Z").Cap1 = 0 And mCONCEPTOSc.Item("PGR2").Total = 0 Then
                        ISR30 = 0
                    ElseIf (mCONCEPTOSc.Item("890Z").Capturado And Not mCONCEPTOSc.Item("890Z").Cap1 = 0) Or Not mCONCEPTOSc.Item("590Z").Cap1 = 0 Then
                        ' A captured nonzero 890Z, or a nonzero 590Z, cancels ISR30 and resets
                        ' 890Z so it is neither captured nor totalled.
                        ISR30 = 0
                        mCONCEPTOSc.Item("890Z").Cap1 = 0 'ESTE SE USA PARA PACTO DE ISR SOLO EN MODO DE PRE CAPTURA
                        'v2.2.2.1 esto ya no proceso para el pacto de ISR

                        mCONCEPTOSc.Item("890Z").Cap3 = 1 'ESTE SE USA PARA NO MOSTRAR O NO INCLUILRO EN PERCEPCIONES
                        'v2.2.2.1 esto ya no proceso para el pacto de ISR

                        mCONCEPTOSc.Item("890Z").Total = 0
                        mCONCEPTOSc.Item("890Z").Capturado = False

                    End If
                End If
            Else
                ISR30 = 0
            End If
            '-------------------------------
            'v2.2.4.19 calcular el complemento compensando con 21 y feriados pagados
            If mCONCEPTOSc.Item("21").Reglamento = 86 And Not mCONCEPTOSc.Item("21").Total = 0 Then
                If mCONCEPTOSc.Item("51B").Capturado Then
                    ISR21 = mCONCEPTOSc.Item("51B").Cap1 - ISR30
                Else
                    ' Same marginal method as for 30, using 21 minus its exempt part EX21.
                    APagar21 = mCONCEPTOSc.Item("21").Total - mCONCEPTOSc.Item("EX21").Total
                    MiRAte21 = (APagar21 / 365) * DiasProyecta
                    TotalIngresos21 = TotalIngresosDiarios + MiRAte21
                    impISR21B.CalculoReglamento113SinSubsEmp_(TotalIngresos21)
                    DiferenciaISR = impISR21B.ISPT - impISR30.ISPT
                    If Not MiRAte21 = 0 Then
                        RateISR = DiferenciaISR / MiRAte21
                        ISR21 = APagar21 * RateISR
                    Else
                        ISR21 = 0
                    End If
                End If

            Else
                ISR21 = 0
            End If
            '-----------------------------------------------
            If mCONCEPTOSc.Item("24").Reglamento = 86 And mCONCEPTOSc.Item("24").Total <> 0 Then
                If mCONCEPTOSc.Item("51B").Capturado Then
                    ISR24 = mCONCEPTOSc.Item("51B").Cap1 - ISR30 - ISR21
                Else
                    ' Concept 24 uses its whole Total, with no exempt amount subtracted. It reuses
                    ' impISR21B, which is recalculated for this base before it is read.
                    APagar24 = mCONCEPTOSc.Item("24").Total
                    MiRAte24 = (APagar24 / 365) * DiasProyecta
                    TotalIngresos24 = TotalIngresosDiarios + MiRAte24
                    impISR21B.CalculoReglamento113SinSubsEmp_(TotalIngresos24)
                    DiferenciaISR = impISR21B.ISPT - impISR30.ISPT
                    If Not MiRAte24 = 0 Then
                        RateISR = DiferenciaISR / MiRAte24
                        ISR24 = APagar24 * RateISR
                    Else
                        ISR24 = 0
                    End If
                End If
            Else
                ISR24 = 0
            End If
            ' With 51B captured, the parts sum to Cap1 whenever at least one of 30, 21 and 24
            ' applies. When none applies, the total is 0.
            mCONCEPTOSc.Item("51B").Total = ISR30 + ISR21 + ISR24
            ' In a special period that is not IsEspecial2, only 51B remains: the regular ISR
            ' concepts are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOSc.Item("51A").Total = 0
                mCONCEPTOSc.Item("51").Total = 0
                mCONCEPTOSc.Item("IMP1").Total = 0
                mCONCEPTOSc.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_REEF.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51C as ISR on PGR3 at the worker's average monthly rate, or the first nonzero captured cap,
    ''' or 0 when captured with all caps zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Secuencias As Integer
        Dim TotalIngresos As Double
        Dim TotalGravados As Double
        Dim RateIsr As Double = 0
        Dim ISR As Double
        Dim impISR As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim mCI As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            If mCI.Capturado Then
                If Not mCI.Cap1 = 0 Then
                    mCI.Total = mCI.Cap1
                ElseIf Not mCI.Cap2 = 0 Then
                    mCI.Total = mCI.Cap2
                ElseIf Not mCI.Cap3 = 0 Then
                    mCI.Total = mCI.Cap3
                Else
                    mCI.Total = 0
                End If
            Else
                ' E.g. SueldoDiario 500 over a 30-day month gives 15000. An ISPT of 1500 gives a
                ' rate of 0.1, so a PGR3 of 800 yields 80.
                Secuencias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                TotalIngresos = mTRABAJADOR.SueldoDiario * Secuencias
                impISR.CalculoReglamento113SinSubsEmp_(TotalIngresos)
                RateIsr = impISR.ISPT / TotalIngresos
                TotalGravados = mCONCEPTOS.Item("PGR3").Total 'PRIMA DOMINICAL DEPENDIENDO
                ISR = TotalGravados * RateIsr
                ' A negative result becomes a positive amount in 800, and 51C is then 0.
                If ISR < 0 Then
                    mCONCEPTOS.Item("800").Total = ISR * -1
                    mCI.Total = 0
                Else
                    mCI.Total = ISR
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ' Agrego para Modificar Saldo Porque se queda Positivo
    Public Function d_51D_AjusteAnualIspt(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured 51D is moved into 890Z when Cap1 is negative, as its absolute value, or into
        ' 590Z when Cap1 is positive, and that concept is marked Capturado. Every field of 51D is
        ' then cleared, so each captured value is transferred only once. An uncaptured 51D is left
        ' untouched.
        Try
            Dim mI_51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If mI_51D.Capturado Then
                If Not mI_51D.Cap1 = 0 Then
                    If mI_51D.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mI_51D.Cap1 * -1
                        mCONCEPTOS.Item("890Z").Capturado = True
                    ElseIf mI_51D.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mI_51D.Cap1
                        mCONCEPTOS.Item("590Z").Capturado = True
                    End If
                End If

                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0

                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero cap becomes the 51B total even when 51B is not Capturado. With all caps
    ''' zero, the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSc = mCONCEPTOS
            If Not mCONCEPTOSc.Item("51B").Cap1 = 0 Then
                mCONCEPTOSc.Item("51B").Total = mCONCEPTOSc.Item("51B").Cap1
            ElseIf Not mCONCEPTOSc.Item("51B").Cap2 = 0 Then
                mCONCEPTOSc.Item("51B").Total = mCONCEPTOSc.Item("51B").Cap2
            ElseIf Not mCONCEPTOSc.Item("51B").Cap3 = 0 Then
                mCONCEPTOSc.Item("51B").Total = mCONCEPTOSc.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51C is either Cap1, or 0 when captured with a zero Cap1, or the instalments owed from saldos
    ''' keyed 51C. The saldo path adds onto whatever 51C Total already holds.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSaldo As CLS_SALDOS
        Dim Saldo1 As Double
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If Not mCONCEPTOS.Item("51C").Cap1 = 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' If the balance exceeds the instalment, the instalment is charged and
                            ' the rest is kept, e.g. 1000 and 300 give Total += 300 and Saldo 700.
                            ' Otherwise the whole balance is charged, e.g. 200 and 300 give Total
                            ' += 200 and Saldo 0. With several matching saldos, Saldo keeps the
                            ' value from the last one.
                            Saldo1 = mSaldo.Saldo - mSaldo.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(Saldo1 > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(Saldo1 > 0, Saldo1, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
