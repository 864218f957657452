' Computes a worker's settlement by running payroll concepts in a fixed order over one shared
' concept collection, keyed by codes such as "DVIG", "42" or "PGR1". ProcesarCalculoFiniquito
' drives the run in this order: day counts, earnings, taxable totals, tax, deductions and
' provisions. That order lets each formula read the Total of concepts written before it. The
' formulas here replace or add to those inherited from CLS_NORBEREX and write Total, Exento and
' Gravado into the concept objects instead of returning values. A captured concept's first nonzero
' capture field usually replaces the computed amount, and errors inside a formula are shown in a
' message box while the caller carries on.
Imports System.Windows.Forms
Imports Consoft
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' Settlement (finiquito) formulas for this client. Inherits the payroll concepts of CLS_NORBEREX,
''' replaces some of them, and sets the order in which all concepts run.
''' </summary>
Public Class CLS_NORBEREX_fin
    Inherits CLS_NORBEREX
    '
    Public Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' No value is returned; the result is left in the concept's Total, Exento and Gravado
        ' fields.
        Try
            '
            Const NCONCEPTO As String = "17"
            '
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.ITEM(NCONCEPTO)
            '
            Dim mSALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' mVECES_SM is fixed at 1, so the exemption cap is five times the minimum wage. With a
            ' minimum wage of 250 the cap is 1250.
            Dim mVECES_SM As Double = 1
            Dim mEXENTO As Double = mSALARIO_MINIMO * 5.0F * mVECES_SM
            '
            If mCONCEPTO.Capturado = True Then
                ' Cap1 is read as a number of days paid at double the daily wage. For example, 2
                ' days at a daily wage of 300 gives 2 × 600 = 1200. Cap2 and Cap3 are taken as
                ' ready amounts, and only the first nonzero capture counts.
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Total = 0
            End If
            '
            If mTRABAJADOR.SueldoDiario <= mSALARIO_MINIMO Then
                ' A worker earning at most the minimum wage gets the whole amount exempt.
                mCONCEPTO.Exento = mCONCEPTO.Total
            Else
                ' Otherwise half the amount is exempt, up to the cap. With a cap of 1250, a total
                ' of 1200 leaves 600 exempt and 600 taxed. A total of 3000 hits the cap, leaving
                ' 1250 exempt and 1750 taxed.
                If mCONCEPTO.Total * 0.5 <= mEXENTO Then
                    mCONCEPTO.Exento = mCONCEPTO.Total * 0.5
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                Else
                    mCONCEPTO.Exento = mEXENTO
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                End If
            End If
            '
        Catch ex As Exception
            ' The error is only shown. The concept keeps whatever fields were set before the
            ' failure, and the caller goes on to the next formula.
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
        '
    End Function

    ''' <summary>
    ''' Same computation as p_17_TiempoExtraFestivoTrabajado, applied to concept 18. Cap1 days are
    ''' paid at double the daily wage, half of the amount is exempt up to five minimum wages, and
    ''' the whole amount is exempt at or below the minimum wage.
    ''' </summary>
    Public Function p_18_DescansoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '
            Const NCONCEPTO As String = "18"
            '
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.ITEM(NCONCEPTO)
            '
            Dim mSALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim mVECES_SM As Double = 1
            Dim mEXENTO As Double = mSALARIO_MINIMO * 5.0F * mVECES_SM
            '
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Total = 0
            End If
            '
            If mTRABAJADOR.SueldoDiario <= mSALARIO_MINIMO Then
                mCONCEPTO.Exento = mCONCEPTO.Total
            Else
                If mCONCEPTO.Total * 0.5 <= mEXENTO Then
                    mCONCEPTO.Exento = mCONCEPTO.Total * 0.5
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                Else
                    mCONCEPTO.Exento = mEXENTO
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                End If
            End If
            '
        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrabajado : " & ex.Message)
        End Try
        '
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund. Unless captured, the total is the balance held under
    ''' saldo "54" plus this period's concept "42", and all of it is exempt. Concept "42" must
    ''' already be computed, which is why p_42_FONDO_AHORRO_ runs just before this in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overrides Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '
            Const NCONCEPTO As String = "44"
            '
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.ITEM(NCONCEPTO)
            '
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                '
                If mSALDOS.ITEM("54") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.ITEM("54").Saldo
                    mCONCEPTO.Exento = mSALDOS.ITEM("54").Saldo
                End If
                '
                mCONCEPTO.Total += mCONCEPTOS("42").Total
                mCONCEPTO.Exento += mCONCEPTOS("42").Total
                ' EX44 is assigned here, not added to. This method must therefore run before
                ' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own exempt part to the same
                ' concept. In the captured branch EX44 is left unchanged.
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
                '
            End If
            '
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
        '
    End Function

    ''' <summary>
    ''' Company side of the savings fund. It follows the same steps as
    ''' p_44_LiquidacionFondoAhorroTrabajador but reads saldo "54A".
    ''' </summary>
    Public Overrides Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '
            Const NCONCEPTO As String = "44A"
            '
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.ITEM(NCONCEPTO)
            '
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                '
                If mSALDOS.ITEM("54A") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.ITEM("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS.ITEM("54A").Saldo
                End If
                '
                mCONCEPTO.Total += mCONCEPTOS("42").Total
                mCONCEPTO.Exento += mCONCEPTOS("42").Total
                ' Adds to EX44 instead of replacing it, so EX44 ends up as the worker's exempt
                ' part plus this one. For example, 5000 from p_44 and 5000 here give 10000.
                mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
                '
            End If
            '
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
        '
    End Function

    ''' <summary>
    ''' Cash grocery allowance. The base comes from the captured value, or from the daily wage times
    ''' a factor chosen by worker type, limited twice and then rounded to whole units. Only branches
    ''' whose key starts with "25" or "34" are paid, and the whole amount is taxable.
    ''' </summary>
    Public Overrides Function p_45A_DESPENSA_EFECTIVO( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        )
        Dim mTRABAJADORC As CLS_TRABAJADORc = Nothing
        Try
            '
            Const NCONCEPTO As String = "45A"
            '
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            mTRABAJADORC = mTRABAJADOR
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '
            'Si trabaja f e i g y el trabajador cobra despensa en efectivo, no se le debe dar toda, solo hasta el 40% del S.M.
            'Redondeamos
            '
            Dim mDiasTrabajados As Double = mCONCEPTOSC("DVIG").Total + _
                                            mCONCEPTOSC("DVAC").Total + _
                                            mCONCEPTOSC("DPEND").Total + _
                                            mCONCEPTOSC("DICG").Total

            ' Incapacity and absence days held on the worker are taken off the day concepts. For
            ' example, 15 counted days with 2 days of incapacity and 1 of absence leave 12.
            mDiasTrabajados = mDiasTrabajados - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
            'No cuento los dias del mes a los que el trabajador no tenga derecho

            Dim mSUELDO_MINIMO As Double
            Dim mTOPE_EXENTO As Double
            Dim DiasDelMes As Double
            Dim mBASE_CALCULO As Double
            Dim Valedespensa As Double

            mSUELDO_MINIMO = GetSalarioMinimo_(mTRABAJADORC, mPERIODOC)
            '
            'Del mes para calcular los $ del mes
            DiasDelMes = mSUELDO_MINIMO * 30
            ' DiasDelMes holds an amount, not a day count: 30 days of minimum wage spread over the
            ' real days of the period's starting month. With a minimum wage of 250 in a 31-day
            ' month it is 250 × 30 / 31 ≈ 241.94 per day.
            DiasDelMes = DiasDelMes / Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            '
            'PARA CALCULAR LA FORMULA
            'MENOR QUE EL 40% DEL S.M.G. MENSUAL (MODALIDAD ANUAL COMERCIAL)
            mTOPE_EXENTO = gPARAMS02.SalarioMinimoDf
            'Cantidad de vale del Trabajador en Dinero(Lo que el trabajador recibe en Dinero por sus vales de despensa)
            '

            If mCONCEPTOSC(NCONCEPTO).Capturado = True Then
                '
                If mCONCEPTOSC(NCONCEPTO).Cap1 <> 0 Then
                    mBASE_CALCULO = mCONCEPTOSC(NCONCEPTO).Cap1
                ElseIf mCONCEPTOSC(NCONCEPTO).Cap2 <> 0 Then
                    mBASE_CALCULO = mCONCEPTOSC(NCONCEPTO).Cap2
                ElseIf mCONCEPTOSC(NCONCEPTO).Cap3 <> 0 Then
                    mBASE_CALCULO = mCONCEPTOSC(NCONCEPTO).Cap3
                Else
                    mBASE_CALCULO = 0
                End If
                '
            Else

                ' A worker type whose trimmed text starts with "S" uses the ValesDespensaSp
                ' factor; every other type uses ValesDespensaCp.
                If Mid$(mTRABAJADORC.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Valedespensa = gPARAMS02.ValesDespensaSp
                Else
                    Valedespensa = gPARAMS02.ValesDespensaCp
                End If
                '
                Dim mMEDIO_MES As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                ' mMEDIO_MES adds the monthly accumulated DVIG, DVAC, DAUS, DIASM, DIPE and DIAST
                ' days. The base therefore spans the days already paid this month plus the current
                ' ones.
                mMEDIO_MES = mMEDIO_MES + mANUALES("DAUS").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIPE").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual
                'Que solo se cuenten las faltas del medio mes (Igual que para el VAEXMX) al calcular le faltaba un cero en los porcentajes y era el 400% y no el 40% lo que se estaba aplicando en el tope

                If mTRABAJADOR.SueldoDiario * Valedespensa > mTOPE_EXENTO * 0.4 Then
                    ' When the daily allowance (daily wage × factor) exceeds 40% of mTOPE_EXENTO,
                    ' the daily rate is held to that 40%. For example, with mTOPE_EXENTO at 250
                    ' the daily limit is 100. A wage of 1500 with factor 0.1 gives 150, so 100 per
                    ' day is used, and over 20 days the base is 2000.
                    mBASE_CALCULO = mTOPE_EXENTO * 0.4 * (mDiasTrabajados + mMEDIO_MES)
                Else
                    'Vale de despensa por 30 dias
                    mBASE_CALCULO = mTRABAJADOR.SueldoDiario * (mDiasTrabajados + mMEDIO_MES) * Valedespensa
                End If
                '
                If mBASE_CALCULO > (DiasDelMes * (mDiasTrabajados + mMEDIO_MES)) Then
                    ' Second ceiling: the base is held to at most DiasDelMes per day over the same
                    ' days. With 241.94 and 20 days that limit is 4838.80, so the 2000 from the
                    ' example above stands.
                    mBASE_CALCULO = DiasDelMes * (mDiasTrabajados + mMEDIO_MES)
                End If
                '
            End If
            '
            'Redondeo al peso mas cercano
            'Si la cantidad tiene fracción y es mayor que 0.5, la parte entera de la cantidad origen más uno
            If mBASE_CALCULO - Decimal.Truncate(mBASE_CALCULO) > 0.5 Then
                ' Rounds to whole units, and only a fraction strictly above 0.5 goes up: 123.6
                ' becomes 124 while 123.5 becomes 123. The Double is converted to Decimal for
                ' Truncate, and captured amounts are rounded as well. For a negative base Truncate
                ' moves toward zero, so -2.7 gives -2.
                mBASE_CALCULO = Decimal.Truncate(mBASE_CALCULO) + 1
                'Si la cantidad tiene fracción y es menor o igual que 0.5, la parte entera de la cantidad origen
            Else
                mBASE_CALCULO = Decimal.Truncate(mBASE_CALCULO)
            End If
            '
            Dim Sucursal As String = Mid$(mTRABAJADOR.ClaveSucursal.Trim, 1, 2)
            ' Only the first two characters of the trimmed branch key are compared. Every other
            ' branch gets 0, even when a value was captured.
            If Sucursal = "25" Or Sucursal = "34" Then
                mCONCEPTOSC(NCONCEPTO).Total = mBASE_CALCULO
            Else
                mCONCEPTOSC(NCONCEPTO).Total = 0
            End If

            '
            mCONCEPTOSC(NCONCEPTO).Exento = 0
            ' Exento is forced to 0, so the full allowance is taxable.
            mCONCEPTOSC(NCONCEPTO).Gravado = mCONCEPTOSC(NCONCEPTO).Total - mCONCEPTOSC(NCONCEPTO).Exento
            '
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_45A_DESPENSA_EFECTIVO (" & mTRABAJADORC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Declared Shadows, not Overrides. A call made through a CLS_NORBEREX reference runs the base
    ''' version instead of this one.
    ''' </summary>
    Public Shadows Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Income tax for the settlement. ProcesarCalculoFiniquito calls it through Me, so this
        ' version is the one used there. Captured 51 values replace the whole computation, and
        ' with all three captures at zero the Total is left as it was.
        Dim mTRABAJADORC As CLS_TRABAJADORc = Nothing
        Try
            '
            mTRABAJADORC = mTRABAJADOR
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mANUALESC As CLS_COLLECTION_CONCEPTOS = mANUALES
            '
            If mCONCEPTOSC("51").Capturado = True Then
                If mCONCEPTOSC("51").Cap1 <> 0 Then
                    mCONCEPTOSC("51").Total = mCONCEPTOSC("51").Cap1
                ElseIf mCONCEPTOSC("51").Cap2 <> 0 Then
                    mCONCEPTOSC("51").Total = mCONCEPTOSC("51").Cap2
                ElseIf mCONCEPTOSC("51").Cap3 <> 0 Then
                    mCONCEPTOSC("51").Total = mCONCEPTOSC("51").Cap3
                End If
            Else
                '
                Dim mDIAS_TRABAJADOS As Double = mCONCEPTOSC("DVIG").Total + mCONCEPTOSC("DVAC").Total + mCONCEPTOSC("DPEND").Total + mCONCEPTOSC("DICG").Total
                '
                Dim mDIAS_TRABAJADOS_ACUMULADOS As Double = mANUALESC("DVIG").AcumuladoMensual + mANUALESC("DVAC").AcumuladoMensual + mANUALESC("DPEND").AcumuladoMensual
                '
                Dim mSUELDO As Double = mCONCEPTOSC("PGR1").Total + mANUALESC("PGR1").AcumuladoMensual
                ' The taxable base is this period's PGR1 plus what PGR1 has accumulated in the
                ' month, so the table lookup uses the whole month's taxable income. When PGR1 is
                ' captured, the captured amount replaces PGR1's Total, and the base is instead
                ' scaled to a 30-day month from the days worked.
                If mCONCEPTOSC("PGR1").Capturado = True Then
                    If mCONCEPTOSC("PGR1").Cap1 <> 0 Then
                        mCONCEPTOSC("PGR1").Total = mCONCEPTOSC("PGR1").Cap1
                    ElseIf mCONCEPTOSC("PGR1").Cap2 <> 0 Then
                        mCONCEPTOSC("PGR1").Total = mCONCEPTOSC("PGR1").Cap2
                    ElseIf mCONCEPTOSC("PGR1").Cap3 <> 0 Then
                        mCONCEPTOSC("PGR1").Total = mCONCEPTOSC("PGR1").Cap3
                    End If
                    ' For example, 3000 / 10 days * 30 = 9000. With zero worked days the base is 0.
                    mSUELDO = If(mDIAS_TRABAJADOS > 0, mCONCEPTOSC("PGR1").Total / mDIAS_TRABAJADOS * 30, 0)
                End If
                '
                'ENCONTRAMOS LA TABLA DE IMPUESTOS
                Dim mTABLA_IMPUESTOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSUELDO)
                Dim mTABLA_IMPUESTOS_S As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSUELDO)
                Dim mTABLA_IMPUESTOS_C As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSUELDO)
                '
                'CALCULAMOS EL IMPUESTO
                Dim mLI As Double = mTABLA_IMPUESTOS.LimiteInferior
                Dim mCF As Double = mTABLA_IMPUESTOS.CuotaFija
                Dim mEX As Double = mTABLA_IMPUESTOS.Excedente / 100.0
                ' Tax is the fixed fee plus the rate on the amount over the lower limit, less tax
                ' already withheld in the month. For example, a base of 9000 with limit 7000, fee
                ' 500 and rate 20 gives 2000 × 0.20 + 500 = 900. With 300 already withheld, IMP1
                ' becomes 600.
                Dim mRES0 As Double = ((mSUELDO - mLI) * mEX) + mCF
                '
                mCONCEPTOSC("IMP1").Total = mRES0 - mANUALESC("IMP1").AcumuladoMensual
                '
                'Este es el credito al salario
                Dim mRES0S As Double = mTABLA_IMPUESTOS_C.CuotaFija
                ' The credit is the fixed fee from another table looked up for the same base, less
                ' credit already given in the month. A captured CRED replaces it before netting.
                mCONCEPTOSC("CRED").Total = mRES0S - mANUALESC("CRED").AcumuladoMensual
                If mCONCEPTOSC("CRED").Capturado = True Then
                    If mCONCEPTOSC("CRED").Cap1 <> 0 Then
                        mCONCEPTOSC("CRED").Total = mCONCEPTOSC("CRED").Cap1
                    ElseIf mCONCEPTOSC("CRED").Cap2 <> 0 Then
                        mCONCEPTOSC("CRED").Total = mCONCEPTOSC("CRED").Cap2
                    ElseIf mCONCEPTOSC("CRED").Cap3 <> 0 Then
                        mCONCEPTOSC("CRED").Total = mCONCEPTOSC("CRED").Cap3
                    End If
                End If
                ' Net tax splits by sign. With IMP1 at 600 and CRED at 700 the result is -100, so
                ' 51 is 0 and 51A holds -100. With CRED at 400, 51 holds 200 and 51A is 0. A zero
                ' result lands in 51A as 0.
                Dim mTRES As Double = mCONCEPTOSC("IMP1").Total - mCONCEPTOSC("CRED").Total
                If mTRES > 0 Then
                    mCONCEPTOSC("51").Total = mTRES
                    mCONCEPTOSC("51A").Total = 0
                Else
                    mCONCEPTOSC("51").Total = 0
                    mCONCEPTOSC("51A").Total = mTRES
                End If
                '
                If mCONCEPTOSC("51A").Capturado = True Then
                    ' A captured 51A overrides the computed amount only after the split, so it can
                    ' sit beside a nonzero 51.
                    If mCONCEPTOSC("51A").Cap1 <> 0 Then
                        mCONCEPTOSC("51A").Total = mCONCEPTOSC("51A").Cap1
                    ElseIf mCONCEPTOSC("51A").Cap2 <> 0 Then
                        mCONCEPTOSC("51A").Total = mCONCEPTOSC("51A").Cap2
                    ElseIf mCONCEPTOSC("51A").Cap3 <> 0 Then
                        mCONCEPTOSC("51A").Total = mCONCEPTOSC("51A").Cap3
                    End If
                End If
                '
            End If
            '
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51_Ispt (" & mTRABAJADORC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, charges only what remains to reach the PolizaSeguroInfonavit amount for the
    ''' bimester. With a policy of 15 and 10 already accumulated it charges 5; once the accumulation
    ''' reaches the policy it charges 0.
    ''' </summary>
    Public Overrides Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '
            Dim mTRABAJADORC As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESC As CLS_COLLECTION_CONCEPTOS = mANUALES
            '
            If mCONCEPTOSC("56B").Capturado = True Then
                If mCONCEPTOSC("56B").Cap1 <> 0 Then
                    mCONCEPTOSC("56B").Total = mCONCEPTOSC("56B").Cap1
                ElseIf mCONCEPTOSC("56B").Cap2 <> 0 Then
                    mCONCEPTOSC("56B").Total = mCONCEPTOSC("56B").Cap2
                ElseIf mCONCEPTOSC("56B").Cap3 <> 0 Then
                    mCONCEPTOSC("56B").Total = mCONCEPTOSC("56B").Cap3
                Else
                    mCONCEPTOSC("56B").Total = mCONCEPTOSC("56B").Cap1
                End If
            Else
                If mANUALESC("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    mCONCEPTOSC("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESC("56B").AcumuladoBimestral
                Else
                    mCONCEPTOSC("56B").Total = 0
                End If
            End If
            '
        Catch ex As Exception
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
        '
    End Function
    ''' <summary>
    ''' Vacation days for the settlement. Unless captured, they come from the worker's
    ''' DiasVacaciones only when the settlement has ConsideraNomina set, with counts of zero or
    ''' below taken as 0; otherwise the Total is left unchanged. p_45A_DESPENSA_EFECTIVO and
    ''' d_51_Ispt add DVAC into their day counts.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            '
            Const NCONCEPTO As String = "DVAC"
            '
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.ITEM(NCONCEPTO)
            '
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mFINIQUITO.ConsideraNomina Then
                    mCONCEPTO.Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If
            End If
            '
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
        '
    End Function

    ''' <summary>
    ''' Runs the whole settlement in dependency order. Every step shares mCONCEPTOS, so a step can
    ''' only read concepts that earlier steps have filled, and moving a call can change results
    ''' without any error. An exception that reaches this Sub's handler skips all remaining steps.
    ''' LiqPrestamos is only passed on to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            '
            With Me
                '
                'ENTRADAS
                .c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'OJO
                .c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .c_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_18_DescansoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'OJO pago de descanso
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_Bono(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Order matters here. p_42 fills concept 42, which both liquidation steps read,
                ' and p_44 resets EX44 before p_44A adds to it.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '
                .p_45A_DESPENSA_EFECTIVO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .p_46A_Becas_Escolares(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                'APLICA LAS PERCEPCIONES QUE AUN NO SE HAN APLICADO.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                '
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51_Ispt below reads PGR1, so it must run after this step.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                '
                .d_51_Ispt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53A_DescuentoDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                .c_PIMTP_Prov_Imss_Trab_Pat(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .c_PIMTPC_Prov_Imss_Trab_Pat_cyv(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'Llamar al final de c_DEDU_DEDUCCIONES (AYUDA), despues de aplicar las deducciones especiales
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_GARDAZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
        '
    End Sub
End Class
