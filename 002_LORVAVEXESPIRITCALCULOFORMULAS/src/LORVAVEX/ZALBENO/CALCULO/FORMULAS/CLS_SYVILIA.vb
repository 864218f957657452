' Payroll formulas for one employee and one period, each reading and writing entries of a shared
' concept collection looked up by code (such as "45", "PGR1", "51"). Results come only from those
' writes, since the functions declare no return type and return Nothing. Captured values Cap1,
' Cap2 and Cap3 override computed totals, with the first nonzero one winning. Earnings functions
' add their taxable part to "PGR1", which the tax functions then read, so earnings must be
' calculated first. Errors are shown in a MessageBox and not rethrown, so totals written before
' the error stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports NomGeneric = LORVAVEX.ZALBENO.CALCULO
Imports LORVAVEX.ZALBENO.CALCULO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_LISTAS
Imports LORVAVEX.ZALBENO.MOD_RECURSOS_HUMANOS
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO
#Region "CODIGO VB.NET"

    ''' <summary>
    ''' Sets concept "43A". If it is captured, the total is the first nonzero of Cap1, Cap2 and
    ''' Cap3, or 0 if all three are zero. Otherwise the total is the annual accumulation of "54"
    ''' minus half of the current total of "71", because the division binds before the subtraction:
    ''' with 10000 and 3000 the total is 8500.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = (0)
                End If
            Else
                mCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates concept "45": a captured amount or a wage-based amount, capped and rounded to
    ''' whole units. Its exempt part is bounded by VSM_DIAS_MES times the days worked, and only the
    ''' taxable remainder is added to "PGR1".
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim diasTrabajados As Integer
        Dim EXENTO_VALES As Double
        Dim VSM_DIAS_MES As Double
        Dim factorIntegracion As Double
        Dim TOTAL_EXENTO As Double
        Dim TOTAL_VALES As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            'Aplicamos asistencias
            diasTrabajados = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("02").Total
            VSM_DIAS_MES = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
            ' This first cap is the value from GetSalarioMinimo_ times 15.2, rounded to an
            ' integer. With 100 the cap is 1520.
            TOTAL_EXENTO = VSM_DIAS_MES * 15.2
            TOTAL_EXENTO = System.Math.Round(TOTAL_EXENTO, 0)
            ' A captured "45" uses Cap1 alone. Cap2 and Cap3 are ignored here, unlike the other
            ' concepts.
            If mCONCEPTOS_("45").Capturado Then
                TOTAL_VALES = mCONCEPTOS_("45").Cap1
            Else
                ' Only the first character of the trimmed worker type chooses the factor. "S" uses
                ' ValesDespensaSp and anything else, including an empty type, uses
                ' ValesDespensaCp.
                If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                    factorIntegracion = gPARAMS02.ValesDespensaSp
                Else
                    factorIntegracion = gPARAMS02.ValesDespensaCp
                End If
                ' Example: a daily wage of 300, 15 days and a factor of 0.1 give 450.
                TOTAL_VALES = mTRABAJADOR_.SueldoDiario * diasTrabajados * factorIntegracion
            End If
            'validar el total de vales de despensa , no pasar nunca mas del exento
            If TOTAL_VALES > TOTAL_EXENTO Then
                ' The cap applies to captured amounts as well as computed ones.
                TOTAL_VALES = TOTAL_EXENTO
            End If
            'redondeamos
            If TOTAL_VALES - Decimal.Truncate(TOTAL_VALES) > 0.5 Then
                TOTAL_VALES = Decimal.Truncate(TOTAL_VALES) + 1
            Else
                TOTAL_VALES = Decimal.Truncate(TOTAL_VALES)
            End If

            'Asignamos al total
            mCONCEPTOS_("45").Total = TOTAL_VALES
            ' TOTAL_EXENTO is reused here with a different meaning: the exemption limit, which is
            ' VSM_DIAS_MES times diasTrabajados rather than the earlier 15.2-based cap.
            TOTAL_EXENTO = (VSM_DIAS_MES * diasTrabajados)
            ' The exempt amount is the smaller of the voucher total and that limit. For example, a
            ' total of 450 against a limit of 1500 leaves everything exempt.
            EXENTO_VALES = IIf(mCONCEPTOS_("45").Total <= TOTAL_EXENTO, mCONCEPTOS_("45").Total, TOTAL_EXENTO)
            'Asignar el exento de vales
            mCONCEPTOS_("EX49").Total = EXENTO_VALES
            ' These lines add to running totals rather than assigning them, so each call to this
            ' function adds to "EXEN" and "PGR1" again.
            mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX49").Total
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("45").Total - mCONCEPTOS_("EX49").Total
            mCONCEPTOS_("45").Exento = EXENTO_VALES
            mCONCEPTOS_("45").Gravado = mCONCEPTOS_("45").Total - mCONCEPTOS_("45").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "46". Cap1 is a count multiplied by 40% of the daily wage, while Cap2 and Cap3 are
    ''' direct amounts. A daily wage of 500 with Cap1 of 3 gives 600. If all three caps are zero,
    ''' the total keeps whatever value it already had.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            If mCONCEPTOS_("46").Cap1 <> 0 Then
                'calcular sd_sb * 0.4 * VALOR
                mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * (0.4) * mCONCEPTOS_("46").Cap1
            ElseIf mCONCEPTOS_("46").Cap2 <> 0 Then
                mCONCEPTOS_("46").Total = mCONCEPTOS_("46").Cap2
            ElseIf mCONCEPTOS_("46").Cap3 <> 0 Then
                mCONCEPTOS_("46").Total = mCONCEPTOS_("46").Cap3
            End If
            ' The whole amount is taxable: it is added to "PGR1" and its exempt part is set to
            ' zero.
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("46").Total
            mCONCEPTOS_("46").Exento = 0.0
            mCONCEPTOS_("46").Gravado = mCONCEPTOS_("46").Total - mCONCEPTOS_("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "50" takes the first nonzero capture as its total, adds all of it to "PGR1" and
    ''' marks it fully taxable. With no capture, the existing total is kept and still added.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("50").Cap1 <> 0 Then
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap1
            ElseIf mCONCEPTOS_("50").Cap2 <> 0 Then
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap2
            ElseIf mCONCEPTOS_("50").Cap3 <> 0 Then
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap3
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("50").Total
            mCONCEPTOS_("50").Exento = 0.0
            mCONCEPTOS_("50").Gravado = mCONCEPTOS_("50").Total - mCONCEPTOS_("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes into "51B" the tax attributable to concept "31" when its Reglamento is 86, using a
    ''' marginal-rate method. The extraordinary amount is spread to a monthly share and added to the
    ''' monthly wage, and the tax increase this causes gives a rate. That rate is then applied to
    ''' the full extraordinary amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim diasMes As Integer
        Dim ingresoPtuExento As Double
        Dim factorIntegracion As Double
        Dim ingresoExtraordinario As Double
        Dim ingresoMensualReal As Double
        Dim multiplicador As Double
        Dim ISPT_AcumMarginacion As Double
        Dim impactoDia As Double
        Dim ispt1 As New CLS_IMPUESTOS
        Dim ispt2 As New CLS_IMPUESTOS
        Dim ispt3 As New CLS_IMPUESTOS
        Dim ingresoMarginacion As Double
        Dim ingresoExtraordinario_dias As Double
        Try
            mCONCEPTOS_ = mCONCEPTOS
            ' The month length comes from the period's start date, so the monthly wage uses 28 to
            ' 31 days.
            diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ingresoMensualReal = (mTRABAJADOR.SueldoDiario) * diasMes
            ' Each CLS_IMPUESTOS instance keeps its own result, which is read back through its
            ' ISPT property after CalculoReglamento113_.
            ispt1.CalculoReglamento113_(ingresoMensualReal)
            If mCONCEPTOS_("31").Reglamento = 86 Then 'PTU
                ingresoExtraordinario = mCONCEPTOS_("31").Total - mCONCEPTOS_("EX31").Total
                ' Only the part above "EX31" is used, spread over 365 days and scaled by 30.4. For
                ' example, 3650 becomes 304 per month.
                ingresoExtraordinario_dias = (ingresoExtraordinario / 365) * 30.4
                ingresoMarginacion = ingresoMensualReal + ingresoExtraordinario_dias
                ispt2.CalculoReglamento113_(ingresoMarginacion)
                ISPT_AcumMarginacion = (ispt2.ISPT - ispt1.ISPT)
                If ingresoExtraordinario_dias <> 0 Then
                    ' Continuing the example: if the tax rises by 30.4 on that 304, the rate is
                    ' 0.1, and 0.1 times 3650 gives 365. The zero test avoids dividing by zero
                    ' when nothing is taxable.
                    impactoDia = ISPT_AcumMarginacion / ingresoExtraordinario_dias
                    ingresoPtuExento = ingresoExtraordinario * impactoDia
                Else
                    ingresoPtuExento = 0
                End If
            Else
                ingresoPtuExento = 0
            End If
            ' Overwrites "51B" rather than adding to it.
            mCONCEPTOS_("51B").Total = ingresoPtuExento
        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Tax by table on the taxable base "PGR1". A positive tax minus subsidy goes to "51" and a
    ''' negative one goes to "51A", then any captured values override the result. Subclasses can
    ''' override this function.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim BASE_GRAVADA As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim ISPT As Double
        Dim DIFERENCIA As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim SUBSIDIO As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            BASE_GRAVADA = mCONCEPTOS_("PGR1").Total

            'calculos de isp
            ISPT = 0
            SUBSIDIO = 0
            ' A base of zero or less leaves both tax and subsidy at zero without consulting the
            ' table named by the period's Tabla_Ispt.
            If BASE_GRAVADA > 0 Then
                ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE_GRAVADA)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE_GRAVADA)
            End If

            'revisar el modo de operacion para anular el subsidio
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                ' An operation mode whose first letter is "C" removes the subsidy, so the whole
                ' tax becomes payable.
                SUBSIDIO = (0)
            End If

            'establecer resultados
            mCONCEPTOS_("IMP1").Total = ISPT
            mCONCEPTOS_("CRED").Total = SUBSIDIO
            DIFERENCIA = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total
            ' A difference of exactly zero matches neither branch, so "51" and "51A" keep their
            ' previous values. "51A" receives the negative amount itself.
            If DIFERENCIA > 0 Then
                mCONCEPTOS_("51").Total = DIFERENCIA
                mCONCEPTOS_("51A").Total = 0
            ElseIf DIFERENCIA < 0 Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = DIFERENCIA
            End If
            ' A captured "51" zeroes "51A". If both are captured, the "51A" block runs last, so
            ' "51A" wins and "51" ends at 0.
            If mCONCEPTOS_("51").Capturado Then
                mCONCEPTOS_("51A").Total = 0
                If mCONCEPTOS_("51").Cap1 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                ElseIf mCONCEPTOS_("51").Cap2 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                ElseIf mCONCEPTOS_("51").Cap3 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                End If
            End If
            If mCONCEPTOS_("51A").Capturado Then
                mCONCEPTOS_("51").Total = (0)
                If mCONCEPTOS_("51A").Cap1 <> 0 Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                ElseIf mCONCEPTOS_("51A").Cap2 <> 0 Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
                ElseIf mCONCEPTOS_("51A").Cap3 <> 0 Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cumulative monthly tax. The period's income is converted to a monthly amount over the days
    ''' contributed so far this month, the tax and credit are looked up in tables, and they are
    ''' prorated to those days. After the first period of the month, the amounts already accumulated
    ''' are subtracted so that only the increase is charged now.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim SDiario As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim CREDITO As Double
        Dim CuotaFija As Double
        Dim SDiarioExtra As Double
        Dim DiasCotizados As Double
        Dim DiasCotizadosHist As Double
        Dim A_Tabla As DataTable
        Dim suma As Double
        Dim DiferenciaISR As Double
        Dim LimInf As Double
        Dim DiferenciaIMSS As Double
        Dim TablaISR_113 As CLS_TABLAS_IMPUESTOS
        Dim TablaISR_114 As CLS_TABLAS_IMPUESTOS
        Dim TablaISR_115 As CLS_TABLAS_IMPUESTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim Excedente As Double
        Dim DIAS_MES As Double
        Dim ANUAL As Double
        Dim IMP1 As Double
        Dim ISR_ As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALES_ = mANUALES
            ' The current days come from "DVIG", "DVAC" and "DPEND". The earlier days come from
            ' the AcumuladoMensual of the same concepts in the annual collection.
            DiasCotizados = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DPEND").Total
            DiasCotizadosHist = mANUALES_("DVIG").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual
            ' In the month's first period only current income and days count: 5000 over 15 days
            ' gives 5000/15*30.4166, about 10139.
            If mPERIODO_.IsMesInicio Then
                If DiasCotizados > 0 Then
                    SDiario = mCONCEPTOS_("PGR1").Total / DiasCotizados * 30.4166
                Else
                    SDiario = 0
                End If
            Else
                SDiario = (mCONCEPTOS_("PGR1").Total) + mANUALES_("PGR1").AcumuladoMensual
                ' A Double used as a condition is True when it is nonzero, so this guards against
                ' dividing by zero days.
                If (DiasCotizados + DiasCotizadosHist) Then
                    SDiario /= (DiasCotizados + DiasCotizadosHist)
                    SDiario *= 30.4166
                Else
                    SDiario = 0
                End If
            End If
            ' A captured "PGR1" replaces the base and recomputes the monthly amount from current
            ' days only, even outside the month's first period.
            If mCONCEPTOS_("PGR1").Cap1 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                SDiario = mCONCEPTOS_("PGR1").Total / DiasCotizados * 30.4166
            ElseIf mCONCEPTOS_("PGR1").Cap2 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
                SDiario = mCONCEPTOS_("PGR1").Total / DiasCotizados * 30.4166
            ElseIf mCONCEPTOS_("PGR1").Cap3 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
                SDiario = mCONCEPTOS_("PGR1").Total / DiasCotizados * 30.4166
            End If
            ' Each table is looked up with the monthly amount. The credit uses only the CuotaFija
            ' of table 115.
            TablaISR_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SDiario)
            TablaISR_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SDiario)
            TablaISR_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SDiario)
            LimInf = TablaISR_113.LimiteInferior
            CuotaFija = TablaISR_113.CuotaFija
            Excedente = TablaISR_113.Excedente / 100
            ' Tax is (income - lower limit) times the excess percentage, plus the fixed fee. For
            ' example, 10000, 8000, 10% and 500 give 700.
            suma = ((SDiario - LimInf) * Excedente) + CuotaFija
            If mPERIODO_.IsMesInicio Then
                mCONCEPTOS_("IMP1").Total = (suma / 30.4166) * (DiasCotizados)
            Else
                ' 700 over 15 cumulative days gives 700/30.4166*15, about 345.21, minus the "IMP1"
                ' already accumulated this month.
                mCONCEPTOS_("IMP1").Total = ((suma / 30.4166) * (DiasCotizados + DiasCotizadosHist)) - mANUALES_("IMP1").AcumuladoMensual
            End If
            If mCONCEPTOS_("IMP1").Capturado Then
                If mCONCEPTOS_("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                ElseIf mCONCEPTOS_("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap2
                ElseIf mCONCEPTOS_("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap3
                End If
            End If
            ' "SUBS" and "SUBN" are always reset to zero by this calculation.
            mCONCEPTOS_("SUBS").Total = (0)
            mCONCEPTOS_("SUBN").Total = (0)
            ' The credit is prorated exactly like the tax and, after the month's first period,
            ' reduced by the "CRED" already accumulated. A nonzero capture overrides it even when
            ' the concept is not marked captured.
            CREDITO = TablaISR_115.CuotaFija
            If mPERIODO_.IsMesInicio Then
                mCONCEPTOS_("CRED").Total = (CREDITO / 30.4166) * (DiasCotizados)
            Else
                mCONCEPTOS_("CRED").Total = ((CREDITO / 30.4166) * (DiasCotizados + DiasCotizadosHist)) - mANUALES_("CRED").AcumuladoMensual
            End If
            If mCONCEPTOS_("CRED").Cap1 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
            ElseIf mCONCEPTOS_("CRED").Cap2 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap2
            ElseIf mCONCEPTOS_("CRED").Cap3 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap3
            End If
            ' Unlike d_51_ISPT_SegunTabla, a difference of exactly zero falls to the else branch
            ' and sets both "51" and "51A" to 0.
            DiferenciaISR = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total
            If DiferenciaISR > 0 Then
                mCONCEPTOS_("51").Total = ((DiferenciaISR))
                mCONCEPTOS_("51A").Total = 0.0
            Else
                mCONCEPTOS_("51").Total = 0.0
                mCONCEPTOS_("51A").Total = ((DiferenciaISR))
            End If
            If mCONCEPTOS_("51").Capturado Then
                If mCONCEPTOS_("51").Cap1 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                ElseIf mCONCEPTOS_("51").Cap2 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                ElseIf mCONCEPTOS_("51").Cap3 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                End If
            End If
            ' A nonzero capture on "51A" is applied even when the concept is not marked captured.
            ' Unlike the "51" override, it does not zero the other concept.
            If mCONCEPTOS_("51A").Cap1 <> 0 Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
            ElseIf mCONCEPTOS_("51A").Cap2 <> 0 Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
            ElseIf mCONCEPTOS_("51A").Cap3 <> 0 Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills "51B" with the tax attributable to concepts "30" and "21" when their Reglamento is 86,
    ''' using the same marginal-rate method as d_51x_REGLAMENTO_86_PTU_ but with a fixed 30-day
    ''' month. In special periods it also clears the regular tax concepts.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ingresoMensualReal As Double
        Dim ingresoExtraordinario As Double
        Dim ingresoOtrosExtraordinario As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim diasMes As Integer
        Dim ISPT_AcumMarginacion As Double
        Dim impactoDia As Double
        Dim ingresoPtuExento As Double
        Dim ingresoOtrosExtraordinarioExento As Double
        Dim ispt1 As New CLS_IMPUESTOS
        Dim ispt2 As New CLS_IMPUESTOS
        Dim ispt3 As New CLS_IMPUESTOS
        Dim ingresoExtraordinario_dias As Double
        Dim ingresoOtrosExtraordinario_dias As Double
        Dim ingresoMarginacion As Double
        Dim ingresoMarginacionOtros As Double
        Try
            mCONCEPTOS_ = mCONCEPTOS
            ' The month is fixed at 30 days, used both for the monthly wage and for spreading the
            ' annual amount.
            diasMes = 30
            ingresoMensualReal = (mTRABAJADOR.SueldoDiario) * diasMes
            ispt1.CalculoReglamento113_(ingresoMensualReal)
            If mCONCEPTOS_("30").Reglamento = 86 Then
                'Validamos si ya existe valor capturado en 51B por ser especial y se requiere mantener secuencia.
                If mCONCEPTOS_("51B").Capturado Then
                    ' A captured "51B", or failing that a captured "51D", supplies Cap1 directly
                    ' as the amount for "30". This keeps the captured value, because "51B" is
                    ' overwritten further down.
                    ingresoPtuExento = mCONCEPTOS_("51B").Cap1
                ElseIf mCONCEPTOS_("51D").Capturado Then
                    ingresoPtuExento = mCONCEPTOS_("51D").Cap1
                Else
                    ' With 3650 above "EX30", the monthly share is 3650/365*30 = 300.
                    ingresoExtraordinario = mCONCEPTOS_("30").Total - mCONCEPTOS_("EX30").Total
                    ingresoExtraordinario_dias = (ingresoExtraordinario / 365) * diasMes
                    ingresoMarginacion = ingresoMensualReal + ingresoExtraordinario_dias
                    ispt2.CalculoReglamento113_(ingresoMarginacion)
                    ISPT_AcumMarginacion = (ispt2.ISPT - ispt1.ISPT)
                    If ingresoExtraordinario_dias <> 0 Then
                        impactoDia = ISPT_AcumMarginacion / ingresoExtraordinario_dias
                        ingresoPtuExento = ingresoExtraordinario * impactoDia
                    Else
                        ingresoPtuExento = 0
                    End If
                End If
            Else
                ingresoPtuExento = 0
            End If
            ' Concept "21" is evaluated independently with its own instance ispt3 against the same
            ' base tax from ispt1, and it has no capture shortcut.
            If mCONCEPTOS_("21").Reglamento = 86 Then
                ingresoOtrosExtraordinario = mCONCEPTOS_("21").Total - mCONCEPTOS_("EX21").Total
                ingresoOtrosExtraordinario_dias = (ingresoOtrosExtraordinario / 365) * diasMes
                ingresoMarginacionOtros = ingresoMensualReal + ingresoOtrosExtraordinario_dias
                ispt3.CalculoReglamento113_(ingresoMarginacionOtros)
                ISPT_AcumMarginacion = (ispt3.ISPT - ispt1.ISPT)
                If ingresoOtrosExtraordinario_dias <> 0 Then
                    impactoDia = ISPT_AcumMarginacion / ingresoOtrosExtraordinario_dias
                    ingresoOtrosExtraordinarioExento = ingresoOtrosExtraordinario * impactoDia
                Else
                    ingresoOtrosExtraordinarioExento = 0
                End If
            Else
                ingresoOtrosExtraordinarioExento = 0
            End If
            ' The two amounts are summed and overwrite "51B".
            mCONCEPTOS_("51B").Total = ingresoPtuExento + ingresoOtrosExtraordinarioExento

            ' When IsEspecial is True and IsEspecial2 is False, the tax results are zeroed. Any
            ' ISR function that runs after this one would write them back.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOS_("51A").Total = (0)
                mCONCEPTOS_("51").Total = (0)
                mCONCEPTOS_("IMP1").Total = (0)
                mCONCEPTOS_("CRED").Total = (0)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes a CLS_TRABAJADOR, not a CLS_TRABAJADORc. It applies the effective tax rate of the
    ''' monthly wage to the total of "PGR3" and stores the result in "51C".
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ingresoMensualReal As Double
        Dim ingresoIt As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim diasMes As Integer
        Dim impactoDia As Double = 0.0
        Dim ingresoPtuExento As Double
        Dim ispt1 As New CLS_IMPUESTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS
            diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ingresoMensualReal = (mTRABAJADOR.SueldoDiario) * diasMes
            ' With a monthly wage of zero or less, "51C" is not touched, which also avoids
            ' dividing by zero.
            If ingresoMensualReal > 0 Then
                ispt1.CalculoReglamento113_(ingresoMensualReal)
                ' Example: a monthly wage of 9000 taxed at 900 gives a rate of 0.1, so a "PGR3"
                ' total of 2000 yields 200.
                impactoDia = ispt1.ISPT / ingresoMensualReal
                ingresoIt = mCONCEPTOS_("PGR3").Total
                ingresoPtuExento = ingresoIt * impactoDia
                mCONCEPTOS_("51C").Total = ingresoPtuExento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept "51D" changes only when it is captured.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mCONCEPTO.Capturado Then
                ' A zero Cap3 makes Cap1 the total. Any nonzero Cap3 sets the total to 0.01
                ' instead, whatever Cap1 holds.
                If mCONCEPTO.Cap3 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture on "51B" replaces the total, regardless of the Capturado flag.
    ''' With no nonzero capture, the computed total stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("51B").Cap1 <> 0 Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            ElseIf mCONCEPTOS_("51B").Cap2 <> 0 Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap2
            ElseIf mCONCEPTOS_("51B").Cap3 <> 0 Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "51C" comes either from Cap1 when captured, or from the employee's "51C" balances,
    ''' where each matching balance adds one instalment and records what remains.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim SALDO_POR_COBRAR As Double
        Dim mSALDO As CLS_SALDOS
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' When captured, a zero Cap1 forces the total to 0. Cap2 and Cap3 are not consulted.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = (0)
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    ' Every balance entry with concept "51C" is processed. The total accumulates
                    ' across all of them, but the concept's Saldo reflects only the last match.
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Saldo 1000 with Descuento 300 leaves 700 to collect.
                            SALDO_POR_COBRAR = mSALDO.Saldo - mSALDO.Descuento
                            mCONCEPTO = mCONCEPTOS("51C")
                            ' Adds to the existing total, which may already hold the amount from
                            ' d_51xx_REGLAMENTO_79_. A positive remainder adds the instalment (300
                            ' in the example), while otherwise the whole remaining balance is
                            ' added and the saldo becomes 0. For example, Saldo 200 with Descuento
                            ' 300 adds 200.
                            mCONCEPTO.Total += IIf(SALDO_POR_COBRAR > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf((SALDO_POR_COBRAR > 0), SALDO_POR_COBRAR, 0)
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
End Namespace
