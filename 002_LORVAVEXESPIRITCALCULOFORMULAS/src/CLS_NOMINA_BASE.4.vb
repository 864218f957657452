' Computes a series of payroll concepts for one worker and one period by reading and writing
' entries of a concept collection keyed by code strings such as "41", "DVIG" or "PGR1", together
' with monthly accumulations in mANUALES, balances in mSALDOS and global parameters in gPARAMS02.
' Most methods share one pattern: a concept flagged Capturado takes its manually captured Cap1 (or
' Cap2/Cap3) value, otherwise it is derived from day counters and rates, and finally its
' Exento/Gravado split is set. No method returns a value; every result lives in the concept
' objects, so call order matters: 44Z sums and then clears 44, 44A and 28, 53 copies 45, and both
' ISR methods need PGR1 already totalled. Each method catches its own exceptions and shows them in
' a MessageBox, leaving the concepts as far as they were updated.
Imports System.Windows.Forms

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO


    ''' <summary>
    ''' Attendance bonus, concept 41: a parameter-driven amount per day worked, capped at minimum
    ''' wage times paid days, and left fully taxable because Exento is forced to 0.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim mQ As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mDIASPAGADOS As Double
        Dim mSALARIO_MINIMO As Double
        Dim mSALARIO_MINIMO_ZONA As Double
        Dim mSALARIO_DIARIO_MINIMO As Double
        Dim mDIASTRABAJADOS As Double
        Try
            _TRABAJADOR = mTRABAJADOR
            mSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            mSALARIO_MINIMO_ZONA = gPARAMS02.SalarioMinimoZona
            mDIASPAGADOS = mCONCEPTOS("DNOM").Total
            ' Cap for the bonus; e.g. SalarioMinimoDf 100 and DNOM 15 give 1500.
            mSALARIO_DIARIO_MINIMO = CDbl(mSALARIO_MINIMO) * CDbl(mDIASPAGADOS)
            mCONCEPTO = mCONCEPTOS("41")
            ' A captured value skips the exclusion list, the formula and the cap, and goes
            ' straight to the exempt/taxable split.
            If mCONCEPTO.Capturado Then 'CAPTURADO
                mCONCEPTO.Total = mCONCEPTO.Cap1
                GoTo LBL_EXENTO
            End If
            '//TRABAJADORES QUE NO TIENEN DERECHOS A P_Asist
            If InStr(gPARAMS02.Trab_p_asis, ("," & _TRABAJADOR.Clave.Trim() & ",")) Then
                '//MOD_49
                Exit Function
            End If
            '//FIN 
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", absence days (DAUS) reduce the days that earn the bonus;
                ' otherwise vigencia, separation and pension days count in full.
                mDIASTRABAJADOS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
            Else
                mDIASTRABAJADOS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
            End If
            ' Categories starting with Q or S use a fixed divisor; others use the period's days.
            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                mQ = 15
            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                mQ = 7
            Else
                mQ = mPERIODO.Dias
            End If
            '---------------------------------------------------------------------
            '20/06/2016
            'Fórmula P_Asis debe jalarse desde parámetros
            '---------------------------------------------------------------------
            If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                If gPARAMS02.PremioAsistenciaCp > 0 Then
                    ' E.g. minimum wage 100, factor 0.1 and 15 days worked give 100 * 0.1 * 15 =
                    ' 150.
                    mCONCEPTO.Total = mSALARIO_MINIMO * gPARAMS02.PremioAsistenciaCp * mDIASTRABAJADOS
                ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                    mCONCEPTO.Total = (gPARAMS02.PremioAsistenciaCc / mQ) * mDIASTRABAJADOS
                End If
            Else 'SIND
                If gPARAMS02.PremioAsistenciaSc > 0 Then
                    mCONCEPTO.Total = (gPARAMS02.PremioAsistenciaSc / mQ) * mDIASTRABAJADOS
                ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                    mCONCEPTO.Total = mSALARIO_MINIMO * gPARAMS02.PremioAsistenciaSp * mDIASTRABAJADOS
                End If
            End If
            '---------------------------------------------------------------------
            If mCONCEPTO.Total >= mSALARIO_DIARIO_MINIMO Then
                ' The cap applies only to the computed path; captured values jumped past it.
                mCONCEPTO.Total = mSALARIO_DIARIO_MINIMO
            End If
' Reached both from the captured path and after the formula, so every non-excluded case ends with
' Gravado equal to Total.
LBL_EXENTO:
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Savings fund, concept 42: a captured amount, or daily wage times days times a fund factor
    ''' limited by a minimum-wage ceiling; the whole amount is exempt and is also copied to EX42 and
    ''' added to EXEN. MOD_CALCULO "F" drops vacation days and zeroes the concept unless it is
    ''' marked IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim VACACIONES As Double
        Dim mDIAS As Integer
        Dim mCONCEPTO_FONDO As Double
        Dim mDIAS_FONDO As Double
        Dim mDIAS_DESCONTAR As Double = 0
        Dim mTOTAL_DIAS As Double
        Dim mAGUINALDOCOMER As Double = 0

        Dim FA_FACTOR As Double
        Dim SALARIO_MINIMO_ZONA As Double
        Dim mLIMITE As Double
        Try
            _PERIODO = mPERIODO
            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS
            SALARIO_MINIMO_ZONA = gPARAMS02.SalarioMinimoZona
            VACACIONES = _CONCEPTOS("DVAC").Total
            If MOD_CALCULO = "F" Then
                VACACIONES = 0
            End If
            ' Ceiling built from the zone minimum wage: e.g. 100 * 30.4 * 10 * 0.13 = 3952 for the
            ' month, then prorated below as 3952 / 30 per day times the paid days, so 15 days give
            ' about 1976.
            mLIMITE = SALARIO_MINIMO_ZONA * 30.4 * 10 * 0.13
            mLIMITE = (mLIMITE / 30) * (_CONCEPTOS("DNOM").Total + (VACACIONES) + _CONCEPTOS("SEPD").Total + _CONCEPTOS("DPEND").Total + _CONCEPTOS("DIASO").Total)
            '//DIAS 1Q=15, 2Q=15
            mDIAS = _PERIODO.Dias
            ' A captured amount is used as is, without the ceiling, and is fully exempt.
            If _CONCEPTOS("42").Capturado Then
                _CONCEPTOS("42").Total = _CONCEPTOS("42").Cap1
                mCONCEPTO_FONDO = CDbl(_CONCEPTOS("42").Total)
                ' In mode "F" a concept not flagged IsFiniquito is zeroed, its captures cleared
                ' and Capturado reset, so later code does not treat it as captured. Both operands
                ' of And are always evaluated.
                If MOD_CALCULO = "F" And _CONCEPTOS("42").IsFiniquito = 0 Then
                    mCONCEPTO_FONDO = 0
                    _CONCEPTOS("42").Cap1 = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Cap2 = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Cap3 = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Total = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Capturado = False
                End If
                _CONCEPTOS("42").Exento = mCONCEPTO_FONDO
                _CONCEPTOS("42").Gravado = _CONCEPTOS("42").Total - _CONCEPTOS("42").Exento
            Else
                '05/04/2016
                If InStr(gPARAMS02.NoPagaFondoDepto, ("," & _TRABAJADOR.ClaveDepartamento.Trim() & ",")) Then
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaFondoPuesto, ("," & _TRABAJADOR.ClavePuesto.Trim() & ",")) Then
                    Exit Function
                End If
                '-------------------------------------------------------------------------------
                '//DIAS A PAGAR VIGENTE , VAC , INC , S.E.P D.,PENCIONES Y PREJUBILATORIA.
                mDIAS_FONDO = _CONCEPTOS("DVIG").Total + VACACIONES + _CONCEPTOS("SEPD").Total + _CONCEPTOS("DPEND").Total
                ' Days counted for the fund: DVIG plus vacation, DIASC, DPEND and SEPD, minus
                ' absences not offset by DIASO; e.g. DVIG 15, DAUS 2, DIASO 0 and the rest 0 give
                ' 13.
                mDIAS_DESCONTAR = VACACIONES + _CONCEPTOS("DIASC").Total + _CONCEPTOS("DPEND").Total + _CONCEPTOS("SEPD").Total
                mAGUINALDOCOMER = _CONCEPTOS("DAUS").Total - _CONCEPTOS("DIASO").Total 'Para los dias de aguinaldo que se suman porque se tomaron en el mes 48
                mTOTAL_DIAS = _CONCEPTOS("DVIG").Total + mDIAS_DESCONTAR - mAGUINALDOCOMER
                ' A negative count, e.g. absences exceeding the other days, is clamped to 0 so the
                ' fund is never negative.
                If mTOTAL_DIAS <= 0 Then
                    mTOTAL_DIAS = 0
                End If
                ' Only the first letter of TipoTrabajador decides the factor: "S" uses
                ' FondoAhorroSp, anything else FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    FA_FACTOR = gPARAMS02.FondoAhorroSp
                Else
                    FA_FACTOR = gPARAMS02.FondoAhorroCp
                End If
                mCONCEPTO_FONDO = _TRABAJADOR.SueldoDiario * mTOTAL_DIAS * FA_FACTOR
                ' On the computed path Cap1 stores the day count used, not an amount.
                _CONCEPTOS("42").Cap1 = mTOTAL_DIAS
                _CONCEPTOS("42").Total = mCONCEPTO_FONDO
                If MOD_CALCULO = "F" And _CONCEPTOS("42").IsFiniquito = 0 Then
                    mCONCEPTO_FONDO = 0
                    _CONCEPTOS("42").Cap1 = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Cap2 = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Cap3 = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Total = mCONCEPTO_FONDO
                    _CONCEPTOS("42").Capturado = False
                End If
                ' The ceiling is applied after the mode "F" check, so it only ever lowers a
                ' non-zero computed amount.
                If mCONCEPTO_FONDO > mLIMITE Then mCONCEPTO_FONDO = mLIMITE
            End If
            ' Both paths end here: 42 and EX42 carry the same amount, and EXEN is added to rather
            ' than assigned, so it keeps any exempt amounts it already held.
            _CONCEPTOS("42").Total = mCONCEPTO_FONDO
            _CONCEPTOS("EX42").Total = mCONCEPTO_FONDO
            _CONCEPTOS("EXEN").Total += _CONCEPTOS("EX42").Total
            _CONCEPTOS("42").Exento = mCONCEPTO_FONDO
            ' Total equals Exento here, so Gravado comes out as 0.
            _CONCEPTOS("42").Gravado = _CONCEPTOS("42").Total - _CONCEPTOS("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Return of the worker's savings, concept 44: a captured value (first non-zero of Cap1, Cap2,
    ''' Cap3, else 0) or the balance of saldo "54". It is set as neither exempt nor taxable.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim _ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim _CONCEPTO As CLS_CONCEPTO
        Try
            _ANUALES = mANUALES
            _CONCEPTO = mCONCEPTOS("44")
            If _CONCEPTO.Capturado Then
                If _CONCEPTO.Cap1 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap1
                ElseIf _CONCEPTO.Cap2 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap2
                ElseIf _CONCEPTO.Cap3 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap3
                Else
                    _CONCEPTO.Total = 0
                End If
            Else
                ' When saldo "54" is absent, Total is not assigned and keeps its prior value.
                If Not mSALDOS("54") Is Nothing Then
                    _CONCEPTO.Total = mSALDOS("54").Saldo
                End If
            End If
            _CONCEPTO.Exento = 0
            _CONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Employer's savings return, concept 44A: same rules as concept 44, but the balance comes from
    ''' saldo "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim _ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim _CONCEPTO As CLS_CONCEPTO
        Try
            _ANUALES = mANUALES
            _CONCEPTO = mCONCEPTOS("44A")
            If _CONCEPTO.Capturado Then
                If _CONCEPTO.Cap1 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap1
                ElseIf _CONCEPTO.Cap2 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap2
                ElseIf _CONCEPTO.Cap3 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap3
                Else
                    _CONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    _CONCEPTO.Total = mSALDOS("54A").Saldo
                End If
            End If
            _CONCEPTO.Exento = 0
            _CONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Savings liquidation, concept 44Z: a captured value, or the sum of concepts 44, 44A and 28;
    ''' those three are then cleared so their amounts are carried only in 44Z.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            _CONCEPTOS = mCONCEPTOS
            ' Unlike 44 and 44A, when all three captures are 0 Total is not reset and keeps its
            ' prior value.
            If _CONCEPTOS("44Z").Capturado Then
                If _CONCEPTOS("44Z").Cap1 <> 0 Then
                    _CONCEPTOS("44Z").Total = _CONCEPTOS("44Z").Cap1
                ElseIf _CONCEPTOS("44Z").Cap2 <> 0 Then
                    _CONCEPTOS("44Z").Total = _CONCEPTOS("44Z").Cap2
                ElseIf _CONCEPTOS("44Z").Cap3 <> 0 Then
                    _CONCEPTOS("44Z").Total = _CONCEPTOS("44Z").Cap3
                End If
            Else
                ' E.g. 44 = 1000, 44A = 1000 and 28 = 50 give 2050; this needs 44 and 44A computed
                ' first.
                _CONCEPTOS("44Z").Total = CDbl(_CONCEPTOS("44").Total) + _CONCEPTOS("44A").Total + _CONCEPTOS("28").Total
            End If
            ' Clearing runs on the captured path as well, so 44, 44A and 28 end at 0 in every case
            ' that reaches here.
            _CONCEPTOS("44").Total = 0
            _CONCEPTOS("44A").Total = 0
            _CONCEPTOS("28").Total = 0
            _CONCEPTOS("44Z").Exento = 0
            _CONCEPTOS("44Z").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Grocery vouchers, concept 45: daily wage times days times a factor, or a captured amount,
    ''' capped at a minimum-wage (or UMA) ceiling. The exempt part goes to concept 49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mACUM_DIAS_TRAB As Double
        Dim mTOTAL_DIAS_TRAB As Double
        Dim mDIAS_DelMes As Integer
        Dim SALARIO_MINIMO As Double
        Dim IMPORTE As Double
        Dim FACTOR As Double
        Dim mVALE_DESPENSA As Double
        Dim mPREDIAS As Double
        Dim mPRECONCEPTO As Double
        Try
            _PERIODO = mPERIODO
            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS
            _ANUALES = mANUALES
            '----------------- SUMA DIAS TRABAJADOS
            mPREDIAS = _CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("SEPD").Total + _CONCEPTOS("DPEND").Total
            ' Absences not offset by DIASO reduce the days; e.g. DVIG 15, DAUS 3, DIASO 1 and the
            ' rest 0 give 13.
            mPREDIAS = mPREDIAS - (_CONCEPTOS("DAUS").Total - _CONCEPTOS("DIASO").Total)
            ' A worker hired inside the period gets calendar days from hire date to period end
            ' inclusive instead; e.g. hired on the 10th with the period ending on the 15th gives
            ' 6.
            If _TRABAJADOR.FechaIngreso >= _PERIODO.FechaInicial And _TRABAJADOR.FechaIngreso <= _PERIODO.FechaFinal Then
                mPREDIAS = DateDiff(DateInterval.Day, _TRABAJADOR.FechaIngreso, _PERIODO.FechaFinal) + 1
            End If
            mACUM_DIAS_TRAB = _ANUALES("DVIG").AcumuladoMensual + _ANUALES("DVAC").AcumuladoMensual + _ANUALES("SEPD").AcumuladoMensual + _ANUALES("DPEND").AcumuladoMensual
            mACUM_DIAS_TRAB -= _ANUALES("DAUS").AcumuladoMensual - _ANUALES("DIASO").AcumuladoMensual
            mTOTAL_DIAS_TRAB = mPREDIAS + mACUM_DIAS_TRAB
            mDIAS_DelMes = Date.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))
            ' Workers with Aplica_Uma "SI" are capped on the UMA daily value, the rest on
            ' SalarioMinimoDf.
            SALARIO_MINIMO = IIf(_TRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mPRECONCEPTO = CDbl(SALARIO_MINIMO) * 30.4
            ' Ceiling prorated to paid days; e.g. 100 * 30.4 / 30 = 101.33 per day, so 15 days
            ' give about 1520.
            mPRECONCEPTO = (mPRECONCEPTO / 30) * (_CONCEPTOS("DNOM").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("SEPD").Total + _CONCEPTOS("DPEND").Total + _CONCEPTOS("DIASO").Total)
            mVALE_DESPENSA = 0
            If _CONCEPTOS("45").Capturado Then
                mVALE_DESPENSA = _CONCEPTOS("45").Cap1
            Else
                FACTOR = IIf(_TRABAJADOR.CategoriaFactor.Trim() = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                ' E.g. SueldoDiario 500, 15 days and factor 0.1 give 750, under a 1520 ceiling.
                mVALE_DESPENSA = CDbl(_TRABAJADOR.SueldoDiario) * mPREDIAS * FACTOR
            End If
            ' The ceiling also limits captured amounts.
            If mVALE_DESPENSA > mPRECONCEPTO Then mVALE_DESPENSA = mPRECONCEPTO
            _CONCEPTOS("45").Total = mVALE_DESPENSA
            ' After the cap Total never exceeds mPRECONCEPTO, so IMPORTE always equals Total,
            ' concept 49 receives the whole amount and Gravado of 45 comes out 0.
            IMPORTE = IIf(_CONCEPTOS("45").Total <= mPRECONCEPTO, _CONCEPTOS("45").Total, mPRECONCEPTO)
            ' The exempt part is written to the Total and Exento of concept 49.
            _CONCEPTOS("49").Total = IMPORTE 'Exento
            _CONCEPTOS("49").Exento = IMPORTE
            _CONCEPTOS("45").Gravado = _CONCEPTOS("45").Total - _CONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & _TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Incapacity subsidy, concept 46: a captured Cap1 replaces Total, otherwise the existing Total
    ''' is kept; the amount is fully taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            If _CONCEPTOS("46").Capturado Then _CONCEPTOS("46").Total = _CONCEPTOS("46").Cap1
            _CONCEPTOS("46").Exento = 0
            _CONCEPTOS("46").Gravado = _CONCEPTOS("46").Total - _CONCEPTOS("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Net salary adjustment, concept 50: same rule as concept 46, with Cap1 replacing Total only
    ''' when captured and the whole amount taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("50").Capturado Then _CONCEPTOS("50").Total = _CONCEPTOS("50").Cap1
            _CONCEPTOS("50").Exento = 0
            _CONCEPTOS("50").Gravado = _CONCEPTOS("50").Total - _CONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Voucher deduction, concept 53: mirrors concept 45, so p_45_ValesDespensa must run first for
    ''' the copy to carry the computed amount.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            If _CONCEPTOS("53").Capturado Then
                ' A captured value overwrites the Total of both 53 and 45, leaving concept 49 and
                ' the Gravado of 45 as they were.
                _CONCEPTOS("53").Total = _CONCEPTOS("53").Cap1
                _CONCEPTOS("45").Total = _CONCEPTOS("53").Cap1
            Else
                _CONCEPTOS("53").Total = _CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Income tax, concept 51 or 51A, from the table-113 tariff and the table-115 subsidy on an
    ''' income base (PGR1) annualised to DiasProyecta days, offset by amounts already withheld this
    ''' month and prorated to the current period's days. Derived classes may replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim _ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mLIMITE_INFERIOR As Double
        Dim mCUOTA_FIJA As Double
        Dim mPORCIENTO As Double
        Dim mDIF As Double
        Dim mISR As Double
        Dim mBASE As Double
        Dim mSUBS As Double
        Dim _TABLAS_IMPUESTOS113 As CLS_TABLAS_IMPUESTOS
        Dim _TABLAS_IMPUESTOS114 As CLS_TABLAS_IMPUESTOS
        Dim _TABLAS_IMPUESTOS115 As CLS_TABLAS_IMPUESTOS
        Dim _PERIODO As CLS_PERIODO
        Dim mSUMDIA As Double
        Dim mSUMPERIODO As Double
        Dim mTOTALDIAS As Double
        Dim MES_SECUENCIAS As Double
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Try
            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS
            _PERIODO = mPERIODO
            _ANUALES = mANUALES

            MES_SECUENCIAS = gPARAMS02.DiasProyecta
            '---------------------------------------------------
            'TOTAL DIAS DE: * VIGENTE * SEPARACION * ETC..
            '               * -ABSENTISMO
            '---------------------------------------------------
            mSUMDIA = _CONCEPTOS("DVIG").Total + _CONCEPTOS("SEPD").Total + _CONCEPTOS("DPEND").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DIASC").Total
            mSUMDIA -= _CONCEPTOS("DAUS").Total
            mSUMPERIODO = _ANUALES("DVIG").AcumuladoMensual + _ANUALES("SEPD").AcumuladoMensual + _ANUALES("DPEND").AcumuladoMensual + _ANUALES("DVAC").AcumuladoMensual + _ANUALES("DIASC").AcumuladoMensual
            mSUMPERIODO -= _ANUALES("DAUS").AcumuladoMensual
            '//CALCULO TOTAL DE DIAS TRABAJADOS.
            '//----------------------------------------------------------
            '//SI FUERA MENSUAL HABRIA QUE PREGUNTAR SI ESTE PERIODO ES EL PRIMER MES DE LA SEMANA
            '//PARA NO REFLEJAR DOBLES INGRESOS DE DIAS YA SUMADOS ANTERIORMNTE
            '//POR EJEMPLO PARA SEMANALES   1*7 + 2 * 7 + 3 * 7 + 4 * (2 O 3)
            '//----------------------------------------------------------------------------
            mTOTALDIAS = mSUMDIA + mSUMPERIODO
            If _CONCEPTOS("PGR1").Total > 0 Then
                ' Month-to-date taxable income plus this period's; the check above uses Total
                ' before any capture, so a captured PGR1 takes effect only if the computed Total
                ' is positive.
                mBASE = _ANUALES("PGR1").AcumuladoMensual + _CONCEPTOS("PGR1").Total
                'MODELO 60
                If mTOTALDIAS > 0 Then mBASE = mBASE / mTOTALDIAS * MES_SECUENCIAS
                'MODELO NA
                If _CONCEPTOS("PGR1").Capturado Then
                    _CONCEPTOS("PGR1").Total = _CONCEPTOS("PGR1").Cap1
                    ' A captured PGR1 becomes the base directly, without the rescaling.
                    mBASE = _CONCEPTOS("PGR1").Total
                End If
                _TABLAS_IMPUESTOS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                _TABLAS_IMPUESTOS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                _TABLAS_IMPUESTOS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)
                mLIMITE_INFERIOR = _TABLAS_IMPUESTOS113.LimiteInferior
                mCUOTA_FIJA = _TABLAS_IMPUESTOS113.CuotaFija
                mPORCIENTO = _TABLAS_IMPUESTOS113.Excedente / 100
                ' Tariff: excess over the lower limit times the rate plus the fixed fee; e.g. base
                ' 12160, limit 10000, rate 20 and fee 1000 give 2160 * 0.2 + 1000 = 1432.
                mISR = (mBASE - mLIMITE_INFERIOR) * mPORCIENTO + mCUOTA_FIJA
                mISR -= _ANUALES("IMP1").AcumuladoMensual
                ' After subtracting tax already withheld this month (e.g. 700, leaving 732), the
                ' rest is prorated to this period's days: 732 / 30.4 * 15 is about 361.18.
                mISR = mISR / MES_SECUENCIAS * mSUMDIA
                _CONCEPTOS("IMP1").Total = mISR
                If _CONCEPTOS("IMP1").Capturado Then _CONCEPTOS("IMP1").Total = _CONCEPTOS("IMP1").Cap1
                _CONCEPTOS("SUBS").Total = 0
                ' Subsidy is the fixed fee of the table-115 row, offset by credit already granted
                ' and prorated the same way as the tax.
                mSUBS = _TABLAS_IMPUESTOS115.CuotaFija
                mSUBS -= _ANUALES("CRED").AcumuladoMensual
                mSUBS = mSUBS / MES_SECUENCIAS * mSUMDIA
                _CONCEPTOS("CRED").Total = mSUBS
                If _CONCEPTOS("CRED").Capturado Then _CONCEPTOS("CRED").Total = _CONCEPTOS("CRED").Cap1
            Else
                _CONCEPTOS("IMP1").Total = 0
                _CONCEPTOS("SUBS").Total = 0
                _CONCEPTOS("CRED").Total = 0
            End If
            ' Net tax: a positive difference goes to 51, a negative one to 51A as a negative
            ' amount; exactly 0 assigns neither and keeps their prior totals.
            mDIF = _CONCEPTOS("IMP1").Total - _CONCEPTOS("CRED").Total
            If mDIF > 0 Then
                _CONCEPTOS("51").Total = mDIF
                _CONCEPTOS("51A").Total = 0
            ElseIf mDIF < 0 Then
                _CONCEPTOS("51").Total = 0
                _CONCEPTOS("51A").Total = mDIF
            End If
            If _CONCEPTOS("51").Capturado Then
                _CONCEPTOS("51").Total = _CONCEPTOS("51").Cap1
                _CONCEPTOS("51A").Total = 0
            End If
            ' Checked after 51, so if both are captured 51A wins and 51 ends at 0.
            If _CONCEPTOS("51A").Capturado Then
                _CONCEPTOS("51").Total = 0
                _CONCEPTOS("51A").Total = _CONCEPTOS("51A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & _TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
LBL_FINAL:
    End Function
    ''' <summary>
    ''' Income tax for the month by projection: this period's PGR1 is multiplied by the periods left
    ''' in the month, added to the month's accumulation, taxed on the monthly tables, and the tax
    ''' still owed is spread evenly over the remaining periods. Derived classes may replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim _ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mLIMITE_INFERIOR As Double
        Dim mCUOTA_FIJA As Double
        Dim mPORCIENTO As Double
        Dim mDIF As Double
        Dim mISR As Double
        Dim mBASE As Double
        Dim mSUBS As Double
        Dim _TABLAS_IMPUESTOS113 As CLS_TABLAS_IMPUESTOS
        Dim _TABLAS_IMPUESTOS114 As CLS_TABLAS_IMPUESTOS
        Dim _TABLAS_IMPUESTOS115 As CLS_TABLAS_IMPUESTOS
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim mDIAS As Integer
        Try
            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS
            _PERIODO = mPERIODO
            _ANUALES = mANUALES
            ' Periods left including the current one; e.g. SecuenciasMes 2 and SecuenciaActual 1
            ' give 2. A result of 0 or less becomes 1, so later divisions never use 0.
            mDIAS = (_PERIODO.SecuenciasMes - _PERIODO.SecuenciaActual) + 1
            If mDIAS <= 0 Then mDIAS = 1
            If _CONCEPTOS("PGR1").Capturado Then
                _CONCEPTOS("PGR1").Total = _CONCEPTOS("PGR1").Cap1
                ' A captured PGR1 is taken as the full monthly base, without projection, and also
                ' drives the positive-income check below.
                mBASE = _CONCEPTOS("PGR1").Total
            Else
                ' E.g. PGR1 5000 in the first of two periods with nothing accumulated gives 5000 *
                ' 2 = 10000; in the second period 5000 * 1 + 5000 accumulated gives 10000 again.
                mBASE = (_CONCEPTOS("PGR1").Total * mDIAS) + _ANUALES("PGR1").AcumuladoMensual
            End If
            If _CONCEPTOS("PGR1").Total > 0 Then
                _TABLAS_IMPUESTOS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                _TABLAS_IMPUESTOS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                _TABLAS_IMPUESTOS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)
                'NUEVA MENSUAL
                If _CONCEPTOS("IMP1").Capturado Then
                    _CONCEPTOS("IMP1").Total = _CONCEPTOS("IMP1").Cap1
                Else
                    mLIMITE_INFERIOR = _TABLAS_IMPUESTOS113.LimiteInferior
                    mCUOTA_FIJA = _TABLAS_IMPUESTOS113.CuotaFija
                    mPORCIENTO = _TABLAS_IMPUESTOS113.Excedente / 100
                    mISR = (mBASE - mLIMITE_INFERIOR) * mPORCIENTO + mCUOTA_FIJA
                    ' Monthly tax minus what was already withheld this month; e.g. 1000 in the
                    ' first period, then 1000 - 500 = 500 in the second.
                    _CONCEPTOS("IMP1").Total = mISR - _ANUALES("IMP1").AcumuladoMensual
                End If
                If _CONCEPTOS("CRED").Capturado Then
                    _CONCEPTOS("CRED").Total = _CONCEPTOS("CRED").Cap1
                Else
                    mSUBS = _TABLAS_IMPUESTOS115.CuotaFija
                    _CONCEPTOS("CRED").Total = mSUBS - _ANUALES("CRED").AcumuladoMensual
                End If
                'DIVIDIMOS ENTRE DIAS MENSUALES PARA PROYECTAR
                'ENTONCES SI SON 28 DIAS DEL MES
                'SI ES SEGUNDA QUINCENA HAY 15 DIAS
                'DUPLICARIAM SI ESTA CAPTURANDO PERIODO Q EN TRABAJADOR
                'CUANDO SE ESTAN CALCULADO EN CONCEPTOS, UNICAMENTE SE REALIZAN MULTIPLICACIONES
                _CONCEPTOS("IMP1").Total = _CONCEPTOS("IMP1").Total / mDIAS
                _CONCEPTOS("CRED").Total = _CONCEPTOS("CRED").Total / mDIAS
            Else
                _CONCEPTOS("IMP1").Total = 0
                _CONCEPTOS("CRED").Total = 0
                _CONCEPTOS("SUBS").Total = 0
            End If
            ' Same net split as the non-projected method: positive to 51, negative to 51A, exactly
            ' 0 leaves both unchanged.
            mDIF = _CONCEPTOS("IMP1").Total - _CONCEPTOS("CRED").Total

            If mDIF > 0 Then
                _CONCEPTOS("51").Total = mDIF
                _CONCEPTOS("51A").Total = 0
            ElseIf mDIF < 0 Then 'un estimulo mayor que el impuesto solo cuando exista mas de un empleo
                _CONCEPTOS("51").Total = 0
                _CONCEPTOS("51A").Total = mDIF
            End If

            If _CONCEPTOS("51").Capturado Then
                _CONCEPTOS("51").Total = _CONCEPTOS("51").Cap1
                _CONCEPTOS("51A").Total = 0
            End If
            ' Checked last, so when both 51 and 51A are captured, 51A wins and 51 is cleared.
            If _CONCEPTOS("51A").Capturado Then
                _CONCEPTOS("51A").Total = _CONCEPTOS("51A").Cap1
                _CONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & _TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
LBL_FINAL:
    End Function
End Class
