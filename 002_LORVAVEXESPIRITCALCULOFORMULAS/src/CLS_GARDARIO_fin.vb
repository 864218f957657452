' Computes the severance-settlement concepts of a payroll run and drives the whole settlement
' calculation. Each concept method pulls one CLS_CONCEPTO by code from the shared concept
' collection and writes its Total, and sometimes Cap1, in place, so later steps see what earlier
' ones wrote. Manually captured values take priority. Otherwise amounts come from the
' CLS_FINIQUITO record, the worker's daily wage, the saldos collection or the tax tables.
' ProcesarCalculoFiniquito runs these methods alongside the inherited concept methods of
' CLS_GARDARIO in one fixed order.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Severance variant of CLS_GARDARIO: it adds the settlement-only concept rules and the full
''' settlement run, and it calls the base class's concept methods through Me.
''' </summary>
Public Class CLS_GARDARIO_fin : Inherits CLS_GARDARIO

    ''' <summary>
    ''' Sets concept 32 from either its captured fields or the settlement record. When captured, the
    ''' first nonzero of Cap1, Cap2 and Cap3 wins: Cap1 counts as days of SueldoDiario, and Cap2 and
    ''' Cap3 are direct amounts. When not captured, IndemnizacionMonto is tried first, then
    ''' IndemnizacionMeses, then IndeminizacionDias, and Cap1 is filled with the equivalent day
    ''' count. Every path returns Nothing, and an exception is shown in a message box and swallowed,
    ''' so the caller's sequence continues.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim c As CLS_CONCEPTO
            c = mCONCEPTOS("32")
            If c.Capturado Then
                ' Cap1 = 15 with SueldoDiario 400 gives Total 6000, and once a branch returns,
                ' Cap2 and Cap3 are never looked at.
                If c.Cap1 <> 0 Then c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario : Return Nothing
                If c.Cap2 <> 0 Then c.Total = c.Cap2 : Return Nothing
                If c.Cap3 <> 0 Then c.Total = c.Cap3 : Return Nothing
                c.Total = 0
            Else
                ' The amount is kept as the total and converted back to days: 9000 with
                ' SueldoDiario 300 stores Cap1 = 30.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then c.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario : c.Total = mFINIQUITO.IndemnizacionMonto : Return Nothing
                ' Each month counts as 30 days: 3 months at SueldoDiario 200 gives Cap1 = 90 and
                ' Total = 18000.
                If mFINIQUITO.IndemnizacionMeses <> 0 Then c.Cap1 = mFINIQUITO.IndemnizacionMeses * 30 : c.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario : Return Nothing
                ' When amount, months and days are all zero, no branch runs, so Cap1 keeps
                ' whatever it held before and Total is set to 0.
                If mFINIQUITO.IndeminizacionDias <> 0 Then c.Cap1 = mFINIQUITO.IndeminizacionDias : c.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario : Return Nothing
                c.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same priority scheme as p_32_GratificacionRetiro, but for concept 32A, fed from
    ''' the Antiguedad amount, months and days of the settlement record.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim c As CLS_CONCEPTO
            c = mCONCEPTOS("32A")
            If c.Capturado Then
                If c.Cap1 <> 0 Then c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario : Return Nothing
                If c.Cap2 <> 0 Then c.Total = c.Cap2 : Return Nothing
                If c.Cap3 <> 0 Then c.Total = c.Cap3 : Return Nothing
                c.Total = 0
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then c.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario : c.Total = mFINIQUITO.AntiguedadMonto : Return Nothing
                If mFINIQUITO.AntiguedadMeses <> 0 Then c.Cap1 = mFINIQUITO.AntiguedadMeses * 30 : c.Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario : Return Nothing
                If mFINIQUITO.AntiguedadDias <> 0 Then c.Cap1 = mFINIQUITO.AntiguedadDias : c.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario : Return Nothing
                ' Reached only when amount, months and days are all zero, and Cap1 then keeps its
                ' previous value.
                c.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Values each day of concept 33 at the daily wage capped at twice the minimum wage that
    ''' GetSalarioMinimo_ returns for this worker and period. A captured Cap1 is a day count at that
    ''' capped wage, while Cap2 and Cap3 are direct amounts.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim c As CLS_CONCEPTO
            c = mCONCEPTOS("33")

            Dim mSalMin As Double
            mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    ' The test is strictly greater, so a wage exactly equal to twice the minimum
                    ' uses SueldoDiario itself, which is the same value.
                    If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                        c.Total = c.Cap1 * (mSalMin * 2) : Return Nothing
                    Else
                        c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario : Return Nothing
                    End If
                End If
                If c.Cap2 <> 0 Then c.Total = c.Cap2 : Return Nothing
                If c.Cap3 <> 0 Then c.Total = c.Cap3 : Return Nothing
                c.Total = 0
            Else
                ' When not captured, Total always gets a value: the capped wage times
                ' PrimaAntiguedad times Antiguedad, with PrimaAntiguedad stored in Cap1. For
                ' example, a minimum of 100 and SueldoDiario 250 give a cap of 200, and
                ' PrimaAntiguedad 12 with Antiguedad 5 then gives 200 * 12 * 5 = 12000.
                If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                    c.Cap1 = mFINIQUITO.PrimaAntiguedad : c.Total = (mSalMin * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad : Return Nothing
                Else
                    c.Cap1 = mFINIQUITO.PrimaAntiguedad : c.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad : Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 49Y, a captured Cap1, Cap2 or Cap3 is taken as a direct amount in that order of
    ''' priority; unlike concept 32, Cap1 is not multiplied by the wage. When not captured, the
    ''' Saldo of balance 64 becomes the total.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO
            Dim CnS As CLS_COLLECTION_CONCEPTOS
            C = mCONCEPTOS("49Y")
            CnS = mCONCEPTOS

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' When balance 64 is absent, Total is not touched and keeps whatever it held
                ' before this call.
                If mSALDOS("64") IsNot Nothing Then
                    C.Total = mSALDOS("64").Saldo
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z acts only when captured, using the same Cap1, Cap2, Cap3 priority as 49Y as
    ''' direct amounts; when not captured, its Total is left unchanged.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO
            Dim CnS As CLS_COLLECTION_CONCEPTOS
            C = mCONCEPTOS("49Z")
            CnS = mCONCEPTOS

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the settlement income tax into concepts IMP1, CRED and 51. Taxable income is this
    ''' run's PGR1 plus the monthly accumulated PGR1 from the annual collection. The tax from table
    ''' 113 and the credit from table 115 each have their monthly accumulated amounts subtracted,
    ''' and 51 receives the positive difference. The method is Overridable and is called through Me,
    ''' so a subclass can replace the whole rule.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTRL As CLS_TRABAJADORc = mTRABAJADOR

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C As CLS_CONCEPTO

            Dim mPERIODOACTIVOS As CLS_PERIODO = mPERIODO

            Dim mANL As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mI_Mensuales_ As Double
            Dim mC_Mensuales_ As Double
            Dim mS_Mensuales_ As Double
            Dim mISPT1 As Double
            Dim ISPT2 As Double
            Dim ISPT3 As Double
            Dim mLI_ As Double
            Dim mCF_ As Double
            Dim mPA_ As Double
            Dim mTABLA113 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA114 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA115 As CLS_TABLAS_IMPUESTOS

            ' These totals are reset first so values from an earlier run never carry over; SUBS
            ' and SUBN stay at zero because nothing below sets them.
            mCNS("IMP1").Total = 0
            mCNS("CRED").Total = 0
            mCNS("SUBS").Total = 0
            mCNS("SUBN").Total = 0

            mI_Mensuales_ = mCNS("PGR1").Total + mANL("PGR1").AcumuladoMensual

            ' A nonzero PGR1 Cap1 replaces both this run's PGR1 total and the income used for the
            ' table lookups, so the accumulated amount is dropped in that case.
            If mCNS("PGR1").Cap1 <> 0 Then
                mCNS("PGR1").Total = mCNS("PGR1").Cap1
                mI_Mensuales_ = mCNS("PGR1").Cap1
            End If

            ' All three table rows are selected by the same income figure.
            mTABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mI_Mensuales_)
            mTABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mI_Mensuales_)
            mTABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mI_Mensuales_)

            mLI_ = mTABLA113.LimiteInferior
            mCF_ = mTABLA113.CuotaFija
            mPA_ = mTABLA113.Excedente / 100

            ' For example, income 10000 with LimiteInferior 8000, Excedente 20 and CuotaFija 500
            ' gives (2000 * 0.20) + 500 = 900; with 300 already accumulated for IMP1, this run's
            ' IMP1 is 600.
            mISPT1 = (((mI_Mensuales_ - mLI_) * mPA_) + mCF_)
            mCNS("IMP1").Total = mISPT1 - mANL("IMP1").AcumuladoMensual

            ' Captured overrides are applied before 51 is derived, so a captured IMP1 or CRED
            ' changes the 51 result.
            If mCNS("IMP1").Capturado Then
                mCNS("IMP1").Total = mCNS("IMP1").Cap1
            End If

            mC_Mensuales_ = mTABLA115.CuotaFija
            mCNS("CRED").Total = mC_Mensuales_ - mANL("CRED").AcumuladoMensual

            If mCNS("CRED").Capturado Then
                mCNS("CRED").Total = mCNS("CRED").Cap1
            End If

            ' Continuing the example, a table-115 CuotaFija of 100 with nothing accumulated gives
            ' CRED 100 and a difference of 500, which becomes the total of 51.
            mS_Mensuales_ = mCNS("IMP1").Total - mCNS("CRED").Total

            ' A zero or negative difference yields no tax, and 51A is zeroed on both branches.
            If mS_Mensuales_ > 0 Then
                mCNS("51").Total = mS_Mensuales_
                mCNS("51A").Total = 0
            Else
                mCNS("51").Total = 0
                mCNS("51A").Total = 0
            End If

            ' A captured 51 replaces the computed tax whatever the sign of the difference.
            If mCNS("51").Capturado Then
                mCNS("51").Total = mCNS("51").Cap1
            End If

            ' 51A takes its Cap1 whenever 51A is captured.
            If mCNS("51A").Capturado Then
                mCNS("51A").Total = mCNS("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement calculation for one worker against the shared collections, which
    ''' every step reads and writes in place. Day counts come first, then the perceptions, then the
    ''' aggregate concepts, then balances, tax and deductions, and finally the summary concepts.
    ''' d_51_ISPT_FIN_ reads the PGR1 total, so the steps ahead of it must keep their place.
    ''' LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones, together with the flag "F".
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Every call goes through Me, so any override in a subclass takes effect.
            With Me
            ' PERCEPCIONES VARIABLES  ------------------------
            .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            '----------------**********************************
            .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The three settlement concepts 32, 32A and 33 are the only perceptions here that
            ' receive mFINIQUITO.
            .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '----------------**********************************

            .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' ----------------**********************************
            ' PERCEPCIONES FIJAS ----------
            .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '----------------**********************************
            .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '----------------**********************************
            .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' This is the first pass over the aggregate concepts; c_PERC_PERCEPCIONES_ runs again
            ' near the end, after 49Y, 49Z and the deductions have set their totals.
            .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Called without the With prefix but still on Me; the "F" flag and LiqPrestamos are
            ' passed only to this call.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' 49Y and 49Z run after the balance and deduction step, and when 49Y is not captured
            ' it reads balance 64 from mSALDOS.
            .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' The tax step runs after the PGR1 aggregate above and before the 51x, 51xx and 51C
            ' steps that follow it.
            .d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '----------------**********************************
            .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            '----------------**********************************
            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '----------------**********************************
            .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '----------------**********************************
            '----------------**********************************
            .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            '----------------**********************************
            .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            '----------------**********************************
            .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************

            '----------------**********************************
            .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------**********************************
            End With
        Catch ex As Exception
            ' An exception that escapes any call ends the sequence at that point, so later
            ' concepts keep whatever totals they held before the run.
            MessageBox.Show("CLS_GARDARIO_fin.ProcesarCalculoFiniquito : " & ex.Message) : Exit Sub
        End Try
    End Sub
End Class
