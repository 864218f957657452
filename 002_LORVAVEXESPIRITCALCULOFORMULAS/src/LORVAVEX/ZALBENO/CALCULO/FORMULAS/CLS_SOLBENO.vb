' Works out payroll concept amounts for one worker and one period. Each method reads global
' parameters from gPARAMS02 and the day-count and amount concepts already in the keyed concept
' collection, then writes Total, Exento, Gravado or the Cap fields on concept entries instead of
' returning a value. A concept flagged Capturado mostly takes its amount from Cap1 (or the first
' nonzero Cap field); otherwise the amount comes from daily salary, day counts and parameter
' rates, then is capped. The methods are order dependent: p_44Z sums and then zeroes 44, 44A and
' 28, d_53 mirrors 45, and p_42 and p_45 add their taxable part to the running PSGR total. Any
' exception is caught and shown in a message box tagged with the method name, and the calculation
' carries on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.CALCULO.CLASES
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "PREMIO DE PUNTUALIDAD "
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.F_01_01
        Try
            Dim xPuntualidad As CLS_CONCEPTO
            Dim xUMA As Double
            Dim xSMZ As Double
            Dim xSAL_DIARIO As Double
            Dim xPERCEPCION_MES_MAXIMA As Double
            Dim xPERCEPCION_MES As Double
            Dim xLIMITE As Double
            Dim xTrabajador As CLS_TRABAJADORc
            xTrabajador = mTRABAJADOR
            ' The same parameter choice sets both xUMA and xSMZ: the daily UMA value when concept
            ' 40 has AplicaUma "SI", otherwise SalarioMinimoDf.
            xUMA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xSMZ = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xSAL_DIARIO = mCONCEPTOS("DNOM").Total
            ' Cap on the bonus, e.g. a daily value of 100 with a DNOM total of 15 gives a cap of
            ' 1500.
            xPERCEPCION_MES_MAXIMA = xUMA * xSAL_DIARIO
            xPuntualidad = mCONCEPTOS("40")
            ' A captured amount is taken as is and skips the exclusion list, the rate and the cap.
            If xPuntualidad.Capturado Then
                xPuntualidad.Total = xPuntualidad.Cap1
            Else
                ' The key is wrapped in commas, so the Trab_p_punt list must start and end with
                ' commas: ",A12,B7," matches A12 but not A1. Leaving here skips the Exento and
                ' Gravado updates below, so they keep their prior values.
                If InStr(gPARAMS02.Trab_p_punt, "," + xTrabajador.Clave.Trim + ",") <> 0 Then Exit Function
                If gPARAMS02.PagoVigencia = "NO" Then
                    xPERCEPCION_MES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                Else
                    xPERCEPCION_MES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                End If
                ' Base for a percentage bonus is the sum of the totals of concepts 01 and 02.
                xLIMITE = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                ' Category "C" uses the Cp rate or the Cc flat amount, and any other category uses
                ' Sp or Sc. A rate of zero or less falls back to the flat amount, e.g. a base of
                ' 5000 at rate 0.1 gives 500.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        xPuntualidad.Total = xLIMITE * gPARAMS02.PremioPuntualidadCp
                    Else
                        xPuntualidad.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        xPuntualidad.Total = xLIMITE * gPARAMS02.PremioPuntualidadSp
                    Else
                        xPuntualidad.Total = gPARAMS02.PremioPuntualidadSc
                    End If
                End If
                ' A bonus equal to or above the cap is set to the cap, so 1800 against a cap of
                ' 1500 becomes 1500.
                If (xPuntualidad.Total >= xPERCEPCION_MES_MAXIMA) Then
                    xPuntualidad.Total = xPERCEPCION_MES_MAXIMA
                End If
            End If
            ' The whole bonus is taxable, so Gravado equals Total.
            xPuntualidad.Exento = 0
            xPuntualidad.Gravado = xPuntualidad.Total - xPuntualidad.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.F_01_02

        Try
            Dim xSMZ As Double
            Dim xUMA As Double
            Dim xSAL_DIARIO As Double
            Dim xPERCEPCION_MES_MAXIMA As Double
            Dim xPERCEPCION_MES As Double
            Dim xLIMITE As Double
            Dim xDivisorFactor As Double
            Dim xPasistencia As CLS_CONCEPTO
            Dim xTrabajador As CLS_TRABAJADORc
            xTrabajador = mTRABAJADOR
            ' The same UMA or minimum wage choice as the punctuality bonus, driven by concept 41.
            xUMA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xSMZ = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xSAL_DIARIO = mCONCEPTOS("DNOM").Total
            xPERCEPCION_MES_MAXIMA = xUMA * xSAL_DIARIO
            xPasistencia = mCONCEPTOS("41")
            If xPasistencia.Capturado Then
                xPasistencia.Total = xPasistencia.Cap1
            Else
                ' The exclusion list Trab_p_asis is searched with comma-wrapped keys, the same way
                ' as in the punctuality bonus.
                If InStr(gPARAMS02.Trab_p_asis, "," + xTrabajador.Clave.Trim + ",") <> 0 Then Exit Function
                ' The day count always includes DVIG, SEPD and DPEND. Absences (DAUS) are
                ' subtracted only when PagoVigencia is "NO".
                If gPARAMS02.PagoVigencia = "NO" Then
                    xPERCEPCION_MES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                Else
                    xPERCEPCION_MES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                End If
                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                    xDivisorFactor = 15
                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                    xDivisorFactor = 7
                End If

                ' Unlike the punctuality bonus, the base here is daily salary times paid days,
                ' e.g. 300 × (15 − 1) = 4200. With rate 0.1 that gives 420, before the cap of xUMA
                ' × DNOM.
                xLIMITE = xTrabajador.SueldoDiario * xPERCEPCION_MES

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        xPasistencia.Total = xLIMITE * gPARAMS02.PremioAsistenciaCp
                    Else
                        xPasistencia.Total = gPARAMS02.PremioAsistenciaCc
                    End If
                Else
                    If gPARAMS02.PremioAsistenciaSp > 0 Then
                        xPasistencia.Total = xLIMITE * gPARAMS02.PremioAsistenciaSp
                    Else
                        xPasistencia.Total = gPARAMS02.PremioAsistenciaSc
                    End If
                End If
                ' The cap works as in the punctuality bonus: a total at or above the cap becomes
                ' the cap.
                If (xPasistencia.Total >= xPERCEPCION_MES_MAXIMA) Then
                    xPasistencia.Total = xPERCEPCION_MES_MAXIMA
                End If
            End If
            xPasistencia.Exento = 0
            xPasistencia.Gravado = xPasistencia.Total - xPasistencia.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region
#Region "FONDO DE AHORRO"
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal MOD_CALCULO As String)
                                        'Implements I_FORMULARIO.F_04_02

        Try
            Dim xPorcentajeCotizacion As Double
            Dim xPERCEPCIONES_MES As Double
            Dim xPERCEPCIONES_MES_VACACIONES As Double = 0
            Dim xDESCUENTOS_MES As Double = 0
            Dim xDiasVacaciones As Double
            Dim xPeriodo As CLS_PERIODO
            Dim xTrabajador As CLS_TRABAJADORc
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            Dim xAnuales As CLS_COLLECTION_CONCEPTOS
            Dim X As Integer
            Dim xLimiteFondoAhorro As Double
            Dim xFondoAhorro As Double
            Dim vPrimaVacacioales As Double
            Dim xUMA As Double
            Dim xPMS_VACACIONALES As Double
            xPeriodo = mPERIODO
            xTrabajador = mTRABAJADOR
            xConceptos = mCONCEPTOS
            xAnuales = mANUALES
            ' AplicaUma picks the base for the proportional cap below. Exento_UMA separately picks
            ' the base for the exempt limit.
            xUMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xPMS_VACACIONALES = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xDiasVacaciones = xConceptos("DVAC").Total
            ' Under MOD_CALCULO "F" vacation days are dropped from every day count below.
            If MOD_CALCULO = "F" Then xDiasVacaciones = 0
            ' The cap is scaled to the days paid, e.g. a base of 100 gives 100 × 30.4 × 10 × 0.13
            ' = 3952. That is 131.73 per day, and 15 DNOM days give about 1976.
            vPrimaVacacioales = xUMA * 30.4 * 10 * 0.13
            vPrimaVacacioales = (vPrimaVacacioales / 30) * (xConceptos("DNOM").Total + xDiasVacaciones + _
                                                           xConceptos("SEPD").Total + _
                                                           xConceptos("DPEND").Total + _
                                                           xConceptos("DIASO").Total)
            ' The exempt limit is reduced by what EX42 already accumulated in the month and
            ' floored at zero. A base of 100 gives 3900, and after 3000 accumulated it leaves 900.
            xLimiteFondoAhorro = xPMS_VACACIONALES * 30 * 10 * 0.13
            xLimiteFondoAhorro = xLimiteFondoAhorro - xAnuales("EX42").AcumuladoMensual
            xLimiteFondoAhorro = IIf(xLimiteFondoAhorro <= 0, 0, xLimiteFondoAhorro)
            X = xPeriodo.Dias
            If mCONCEPTOS("42").Capturado Then
                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                xFondoAhorro = mCONCEPTOS("42").Total
                'Afectar calculo de Liquidacion
                If (MOD_CALCULO = "F") And (mCONCEPTOS("42").IsFiniquito = False) Then
                    xFondoAhorro = 0
                    mCONCEPTOS("42").Cap1 = xFondoAhorro
                    mCONCEPTOS("42").Cap2 = xFondoAhorro
                    mCONCEPTOS("42").Cap3 = xFondoAhorro
                    mCONCEPTOS("42").Total = xFondoAhorro
                    mCONCEPTOS("42").Capturado = False
                End If
                'Calculo exento
                If xFondoAhorro > xLimiteFondoAhorro Then
                    xConceptos("42").Exento = xLimiteFondoAhorro
                Else
                    xConceptos("42").Exento = xFondoAhorro
                End If
            Else
                'No paga fondo
                If InStr(gPARAMS02.NoPagaFondoDepto, "," + xTrabajador.ClaveDepartamento.Trim + ",") Then
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + xTrabajador.ClavePuesto.Trim + ",") Then
                    Exit Function
                End If
                xPERCEPCIONES_MES = xConceptos("DVIG").Total + _
                                    xDiasVacaciones + _
                                    xConceptos("SEPD").Total + _
                                    xConceptos("DPEND").Total

                xPERCEPCIONES_MES_VACACIONES = xDiasVacaciones + _
                                               xConceptos("DIASC").Total + _
                                               xConceptos("DPEND").Total + _
                                               xConceptos("SEPD").Total

                ' The effective day count is DVIG + (vacation + DIASC + DPEND + SEPD) − (DAUS −
                ' DIASO). This replaces the value assigned just above.
                xDESCUENTOS_MES = xConceptos("DAUS").Total - xConceptos("DIASO").Total
                xPERCEPCIONES_MES = xConceptos("DVIG").Total + _
                                    xPERCEPCIONES_MES_VACACIONES - xDESCUENTOS_MES

                ' A negative day count is floored to zero, so the fund never goes negative.
                If xPERCEPCIONES_MES <= 0 Then xPERCEPCIONES_MES = 0
                ' The rate depends on the first letter of TipoTrabajador: "S" uses FondoAhorroSp,
                ' and anything else uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    xPorcentajeCotizacion = gPARAMS02.FondoAhorroSp
                Else
                    xPorcentajeCotizacion = gPARAMS02.FondoAhorroCp
                End If
                ' For example, a daily salary of 300 × 15 days × 0.13 gives 585. Cap1 keeps the
                ' day count used, and Total the computed amount.
                xFondoAhorro = xTrabajador.SueldoDiario * xPERCEPCIONES_MES * xPorcentajeCotizacion
                xConceptos("42").Cap1 = xPERCEPCIONES_MES
                xConceptos("42").Total = xFondoAhorro
                'Afectando Liquidacion
                If (MOD_CALCULO = "F") And (mCONCEPTOS("42").IsFiniquito = False) Then
                    xFondoAhorro = 0
                    mCONCEPTOS("42").Cap1 = xFondoAhorro
                    mCONCEPTOS("42").Cap2 = xFondoAhorro
                    mCONCEPTOS("42").Cap3 = xFondoAhorro
                    mCONCEPTOS("42").Total = xFondoAhorro
                    mCONCEPTOS("42").Capturado = False
                End If
                'Calculo exento
                If xFondoAhorro > vPrimaVacacioales Then xFondoAhorro = vPrimaVacacioales
                If xFondoAhorro > xLimiteFondoAhorro Then
                    xConceptos("42").Exento = xLimiteFondoAhorro
                Else
                    xConceptos("42").Exento = xFondoAhorro
                End If
            End If
            ' EX42 mirrors the exempt part. PSGR is incremented with the taxable remainder (Total
            ' − exempt), so each call adds to it again.
            xConceptos("42").Total = xFondoAhorro
            xConceptos("EX42").Total = xConceptos("42").Exento
            xConceptos("PSGR").Total += xConceptos("42").Total - xConceptos("EX42").Total
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.F_04_04
        Try
            Dim xDevolucionFondoAhorroTrabajador As CLS_CONCEPTO
            Dim mANUALE As CLS_COLLECTION_CONCEPTOS
            mANUALE = mANUALES
            xDevolucionFondoAhorroTrabajador = mCONCEPTOS("44")
            ' A captured refund takes the first nonzero of Cap1, Cap2 and Cap3, and becomes zero
            ' if all three are zero.
            If xDevolucionFondoAhorroTrabajador.Capturado Then
                If Not (xDevolucionFondoAhorroTrabajador.Cap1 = 0) Then
                    xDevolucionFondoAhorroTrabajador.Total = xDevolucionFondoAhorroTrabajador.Cap1
                ElseIf Not (xDevolucionFondoAhorroTrabajador.Cap2 = 0) Then
                    xDevolucionFondoAhorroTrabajador.Total = xDevolucionFondoAhorroTrabajador.Cap2
                ElseIf Not (xDevolucionFondoAhorroTrabajador.Cap3 = 0) Then
                    xDevolucionFondoAhorroTrabajador.Total = xDevolucionFondoAhorroTrabajador.Cap3
                Else
                    xDevolucionFondoAhorroTrabajador.Total = 0
                End If
            Else
                ' Without capture the refund is the balance held under key "54". If that balance
                ' is absent, Total keeps its current value.
                If Not mSALDOS("54") Is Nothing Then
                    xDevolucionFondoAhorroTrabajador.Total = mSALDOS("54").Saldo
                End If

            End If
            ' The refund is reported with zero exempt and zero taxable parts.
            xDevolucionFondoAhorroTrabajador.Exento = 0
            xDevolucionFondoAhorroTrabajador.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.F_04_041
        Try
            Dim xDevolucionFondoAhorroEmpresa As CLS_CONCEPTO
            Dim mANUALE As CLS_COLLECTION_CONCEPTOS
            mANUALE = mANUALES
            xDevolucionFondoAhorroEmpresa = mCONCEPTOS("44A")
            ' The same capture priority as the worker refund, using Cap1, then Cap2, then Cap3.
            If xDevolucionFondoAhorroEmpresa.Capturado Then
                If Not (xDevolucionFondoAhorroEmpresa.Cap1 = 0) Then
                    xDevolucionFondoAhorroEmpresa.Total = xDevolucionFondoAhorroEmpresa.Cap1
                ElseIf Not (xDevolucionFondoAhorroEmpresa.Cap2 = 0) Then
                    xDevolucionFondoAhorroEmpresa.Total = xDevolucionFondoAhorroEmpresa.Cap2
                ElseIf Not (xDevolucionFondoAhorroEmpresa.Cap3 = 0) Then
                    xDevolucionFondoAhorroEmpresa.Total = xDevolucionFondoAhorroEmpresa.Cap3
                Else
                    xDevolucionFondoAhorroEmpresa.Total = 0
                End If
            Else
                ' The balance under key "54A" supplies the company refund when nothing is captured
                ' and the balance exists.
                If Not mSALDOS("54A") Is Nothing Then
                    xDevolucionFondoAhorroEmpresa.Total = mSALDOS("54A").Saldo
                End If
            End If
            xDevolucionFondoAhorroEmpresa.Exento = 0
            xDevolucionFondoAhorroEmpresa.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
                                        'Implements I_FORMULARIO.F_04_04Z
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            xConceptos = mCONCEPTOS
            ' Captured values take the first nonzero Cap field. Unlike concepts 44 and 44A, if all
            ' three are zero the Total is left unchanged.
            If xConceptos("44Z").Capturado Then
                If Not xConceptos("44Z").Cap1 = 0 Then
                    xConceptos("44Z").Total = xConceptos("44Z").Cap1
                ElseIf Not xConceptos("44Z").Cap2 = 0 Then
                    xConceptos("44Z").Total = xConceptos("44Z").Cap2
                ElseIf Not xConceptos("44Z").Cap3 = 0 Then
                    xConceptos("44Z").Total = xConceptos("44Z").Cap3
                End If
            Else
                ' Without capture the total is the sum of concepts 44, 44A and 28, so this must
                ' run after those are filled. For example, 1000 + 1000 + 50 gives 2050.
                xConceptos("44Z").Total = xConceptos("44").Total + xConceptos("44A").Total + _
                                          xConceptos("28").Total
            End If
            ' The source concepts are always zeroed, even when 44Z was captured, so their amounts
            ' are reported only under 44Z.
            xConceptos("44").Total = 0
            xConceptos("44A").Total = 0
            xConceptos("28").Total = 0
            xConceptos("44Z").Exento = 0
            xConceptos("44Z").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "VALES DESPENSA"
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.F_01_15
        ' Declared outside Try so the error handler can include the worker's key in its message.
        Dim xTrabajador As CLS_TRABAJADORc = Nothing
        Try
            Dim xPeriodo As CLS_PERIODO
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            Dim xAnuales As CLS_COLLECTION_CONCEPTOS
            Dim vPercepcionesTotales As Double
            Dim vPercepcionesAcumuladas As Double
            Dim vPercepcionesMensuales As Double

            xPeriodo = mPERIODO
            xTrabajador = mTRABAJADOR
            xConceptos = mCONCEPTOS
            xAnuales = mANUALES
            ' Paid days for the period are DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO).
            vPercepcionesTotales = xConceptos("DVIG").Total + _
                                   xConceptos("DVAC").Total + _
                                   xConceptos("SEPD").Total + _
                                   xConceptos("DPEND").Total
            vPercepcionesTotales -= (xConceptos("DAUS").Total - xConceptos("DIASO").Total)

            ' For a worker hired within the period, the day count is replaced by the days from the
            ' hire date to period end, inclusive. A hire on the 10th with period end on the 15th
            ' gives 6.
            If xTrabajador.FechaIngreso >= xPeriodo.FechaInicial And xTrabajador.FechaIngreso <= xPeriodo.FechaFinal Then
                vPercepcionesTotales = DateDiff(DateInterval.Day, xTrabajador.FechaIngreso, xPeriodo.FechaFinal) + 1
            End If

            ' The same day formula over the month's accumulated annual values. Adding it makes the
            ' vouchers cover the whole month's days.
            vPercepcionesAcumuladas = xAnuales("DVIG").AcumuladoMensual + _
                                      xAnuales("DVAC").AcumuladoMensual + _
                                      xAnuales("SEPD").AcumuladoMensual + _
                                      xAnuales("DPEND").AcumuladoMensual
            vPercepcionesAcumuladas -= (xAnuales("DAUS").AcumuladoMensual - xAnuales("DIASO").AcumuladoMensual)
            vPercepcionesMensuales = vPercepcionesTotales + vPercepcionesAcumuladas


            Dim xSalarioTope As Double
            Dim xValesTotal As Double
            Dim xDiasMesCalculo As Integer
            Dim xUMA As Double
            Dim xPMS_VACACIONALES As Double

            xDiasMesCalculo = Date.DaysInMonth(Year(xPeriodo.FechaInicial), Month(xPeriodo.FechaInicial))

            xUMA = IIf(xConceptos("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xPMS_VACACIONALES = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The proportional cap is the daily base × 30.4 / 30 per day, e.g. 100 × 30.4 / 30 ×
            ' 30 days = 3040.
            xSalarioTope = xUMA * 30.4
            xSalarioTope = (xSalarioTope / 30) * vPercepcionesMensuales

            ' The monthly exempt limit is the Exento_UMA base × 30, less the EX49 exemption
            ' already accumulated, floored at zero. For example, 3000 − 1000 gives 2000.
            xValesTotal = xPMS_VACACIONALES * 30
            xValesTotal -= xAnuales("EX49").AcumuladoMensual
            xValesTotal = IIf(xValesTotal <= 0, 0, xValesTotal)

            Dim xVales As Double
            xVales = 0
            ' A captured voucher amount is used regardless of IsMesFin and is not limited by
            ' xSalarioTope. Only its exempt part is limited.
            If xConceptos("45").Capturado Then
                xVales = xConceptos("45").Cap1
                If xVales > xValesTotal Then
                    xConceptos("45").Exento = xValesTotal
                Else
                    xConceptos("45").Exento = xVales
                End If
            Else
                ' Computed vouchers are produced only in a period flagged IsMesFin. In other
                ' periods xVales stays zero and nothing is written.
                If xPeriodo.IsMesFin Then
                    Dim xPorcentajeFactor As Double
                    xPorcentajeFactor = IIf(xTrabajador.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                    ' Category "C" uses ValesDespensaCp and others ValesDespensaSp. For example,
                    ' 300 × 30 × 0.1 = 900, which is then cut to the proportional cap and split
                    ' against the exempt limit.
                    xVales = xTrabajador.SueldoDiario * vPercepcionesMensuales * xPorcentajeFactor
                    If xVales > xSalarioTope Then xVales = xSalarioTope
                    If xVales > xValesTotal Then
                        xConceptos("45").Exento = xValesTotal
                    Else
                        xConceptos("45").Exento = xVales
                    End If
                End If
            End If

            ' With zero or negative vouchers, Total, EX49 and PSGR are left untouched. The exempt
            ' part of concept 45 is written into EX49, and its taxable remainder is added to PSGR.
            If xVales > 0 Then
                xConceptos("45").Total = xVales
                xConceptos("EX49").Total = xConceptos("45").Exento
                xConceptos("PSGR").Total += xConceptos("45").Total - xConceptos("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & xTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "SUBSIDIO POR INCAPACIDAD (46 y 526)"
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             ) 'Implements I_FORMULARIO.F_01_16
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            Dim xTrabajador As CLS_TRABAJADORc
            xConceptos = mCONCEPTOS
            xTrabajador = mTRABAJADOR
            ' Only a captured amount sets the total. Otherwise the Total already held is kept, and
            ' it is reported as fully taxable.
            If xConceptos("46").Capturado Then
                xConceptos("46").Total = xConceptos("46").Cap1
            End If

            xConceptos("46").Exento = 0
            xConceptos("46").Gravado = xConceptos("46").Total - xConceptos("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   ) 'Implements I_FORMULARIO.F_86300_02
        Try
            Dim xTrabajador As CLS_TRABAJADORc
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            xTrabajador = mTRABAJADOR
            xConceptos = mCONCEPTOS

            ' Only a captured value reaches Total. Exento and Gravado are not touched here.
            If xConceptos("890Z").Capturado Then
                xConceptos("890Z").Total = xConceptos("890Z").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   ) 'Implements I_FORMULARIO.F_86300_04
        Try
            Dim xTrabajador As CLS_TRABAJADORc
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            xTrabajador = mTRABAJADOR
            xConceptos = mCONCEPTOS

            ' The same capture-only rule as the 890Z adjustment, applied to concept 590Z.
            If xConceptos("590Z").Capturado Then
                xConceptos("590Z").Total = xConceptos("590Z").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.F_01_17
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            xConceptos = mCONCEPTOS


            ' A captured Cap1 sets the total, and whatever Total ends up holding is reported as
            ' fully taxable.
            If xConceptos("50").Capturado Then
                xConceptos("50").Total = xConceptos("50").Cap1
            End If
            xConceptos("50").Exento = 0
            xConceptos("50").Gravado = xConceptos("50").Total - xConceptos("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DESTAJO"
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.D_01_15
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS
            Dim xTrabajador As CLS_TRABAJADORc
            Dim xPeriodo As CLS_PERIODO
            xConceptos = mCONCEPTOS
            xTrabajador = mTRABAJADOR
            xPeriodo = mPERIODO
            ' A captured amount overwrites both 53 and the total of concept 45. EX49 and PSGR,
            ' already set from 45, are not recalculated.
            If xConceptos("53").Capturado Then
                xConceptos("53").Total = xConceptos("53").Cap1
                xConceptos("45").Total = xConceptos("53").Cap1
            Else
                ' Without capture, 53 mirrors concept 45, so this must run after
                ' p_45_ValesDespensa to see its result.
                xConceptos("53").Total = xConceptos("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
End Namespace
