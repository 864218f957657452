' Payroll formulas for one employee and one period. Each formula reads and writes entries of a
' concept collection keyed by code strings (Total, Exento, Gravado, Cap1 to Cap3, Capturado, plus
' the month-accumulated values in the annual collection) and returns nothing. The earnings
' formulas compute a concept, split it into exempt and taxable parts, and add the taxable part
' into the shared PSGR or PGR1 totals. The ISR formulas then read PGR1 and PSGR, consult the tax
' tables and write IMP1, CRED, 51 and 51A, so earnings only count toward the tax when their
' formula runs before the ISR formula. Captured values override computed ones throughout, and
' every formula catches its own exceptions and shows them in a message box instead of propagating,
' which can leave the collection partly updated.
#Region "Option & Imports..."
Option Strict Off
Option Explicit On

Imports DALSQL
Imports VISUAL_PERS.UTILS
Imports VISUAL_PERS.UTILS.Comunes
Imports VISUAL_PERS.UTILS.MOD_DATOS_BASE
Imports VISUAL_PERS.UTILS.DALSQL.SQL

#End Region

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

#Region "FORMULAS SUELDOS Y PATRONES Y COLECTIVOS MASIVOS"

    ''' <summary>
    ''' Computes concept 45 and its exempt share, copies the exempt amount into 49 and EX49, and
    ''' adds the taxable excess to PSGR. The exemption is a monthly cap of 30 daily rates less what
    ''' EX49 already holds for the month, so later periods in a month get less. Example: rate 100
    ''' and EX49 accumulated 2500 leave 3000 − 2500 = 500; a proposal of 700 then gives Exento 500
    ''' and PSGR grows by 200.
    ''' </summary>
    Public Function p_45_ValesDespensa(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        )
        Try
            Dim mPER = mPERIODO
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim mMAN = mANUALES
            Dim DiasTrabajados, Vales, ValExento, Dteriorado, Dvigente, temp As Double
            Dim UMA, PosiblesDiasPeriodo As Double
            Dim ExentoUMA, DiasExentoUMA, LimitePropuesta, ExentoRecalculo As Double
            Dim PosiblesDiasMes As Integer
            Dim ValesPropuesta, FactorValePeriodo, Dap, Das, ValesUMA As Double
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            '************************************************************************************
            DiasTrabajados = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
            ' Days in this period are DVIG, DVAC, SEPD and DPEND, plus DIASO, minus DAUS; e.g. 15
            ' + 0 + 0 + 0 − 1 + 0 = 14.
            DiasTrabajados = DiasTrabajados - mCON.Item("DAUS").Total + mCON.Item("DIASO").Total
            '************************************************************************************
            Dvigente = mMAN.Item("DVIG").AcumuladoMensual + mMAN.Item("DVAC").AcumuladoMensual + mMAN.Item("SEPD").AcumuladoMensual + mMAN.Item("DPEND").AcumuladoMensual
            ' The same day count is taken here from the month-accumulated values of the earlier
            ' periods.
            Dvigente = Dvigente - mMAN.Item("DAUS").AcumuladoMensual + mMAN.Item("DIASO").AcumuladoMensual
            PosiblesDiasPeriodo = DiasTrabajados + Dvigente
            ' An AplicaUma of exactly "SI" selects the daily UMA for the proposal cap. Any other
            ' text, including a different case or padding, selects SalarioMinimoDf.
            UMA = IIf(mCON.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exemption rate is chosen separately by the Exento_UMA flag, so the proposal cap
            ' and the exemption cap can use different rates.
            ExentoUMA = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The proposal cap is 15 daily rates plus one more for each DPEND day; e.g. rate 100
            ' with 2 pending days gives 100 × 17 = 1700.
            LimitePropuesta = UMA * (15 + mCON.Item("DPEND").Total)
            ExentoRecalculo = ExentoUMA * 30
            ExentoRecalculo = ExentoRecalculo - mMAN.Item("EX49").AcumuladoMensual
            ' Floors the remaining exemption at zero once the month's EX49 has used it up.
            ExentoRecalculo = IIf(ExentoRecalculo <= 0, 0, ExentoRecalculo)
            ValesPropuesta = 0
            ' A captured amount is taken as is and skips both the category formula and the 15-rate
            ' cap; only the exemption cap still applies to it.
            If mCON.Item("45").Capturado Then
                ValesPropuesta = IIf(mCON.Item("45").Cap1 = 0, 0, mCON.Item("45").Cap1)
                If ValesPropuesta > ExentoRecalculo Then
                    ValExento = ExentoRecalculo
                Else
                    ValExento = ValesPropuesta
                End If
            Else
                ' Category "C" pays a fraction of salary, SueldoDiario × days × ValesDespensaCp;
                ' e.g. 300 × 14 × 0.1 = 420.
                If mTRAB.CategoriaFactor.Trim = "C" Then
                    FactorValePeriodo = gPARAMS02.ValesDespensaCp
                    ValesPropuesta = mTRAB.SueldoDiario * DiasTrabajados * FactorValePeriodo
                End If
                ' Category "S" spreads a fixed monthly amount over the days, ValesDespensaSc / 30
                ' × days; e.g. 1500 / 30 × 14 = 700. Any other category leaves the proposal at
                ' zero, so nothing below is written.
                If mTRAB.CategoriaFactor.Trim = "S" Then
                    FactorValePeriodo = gPARAMS02.ValesDespensaSc
                    ValesPropuesta = (FactorValePeriodo / 30) * DiasTrabajados
                End If
                'Por tope de exento,  15 UMA por dias pendientes de pago
                If ValesPropuesta > LimitePropuesta Then
                    ValesPropuesta = LimitePropuesta
                End If
                ' The exempt share is the smaller of the proposal and the remaining monthly
                ' exemption.
                If ValesPropuesta > ExentoRecalculo Then
                    ValExento = ExentoRecalculo
                Else
                    ValExento = ValesPropuesta
                End If
            End If
            ' Concepts are written only for a positive proposal; at zero, 45, 49, EX49 and PSGR
            ' keep whatever values they already had.
            If ValesPropuesta > 0 Then
                mCON.Item("45").Total = ValesPropuesta
                mCON.Item("45").Exento = ValExento
                mCON.Item("49").Total = ValExento
                mCON.Item("EX49").Total = ValExento
                ' This is an addition, so the taxable part (Total − Exento) stacks on what earlier
                ' formulas put into PSGR, and each call adds it again.
                mCON.Item("PSGR").Total += mCON.Item("45").Total - mCON.Item("45").Exento
            End If
        Catch Ex As Exception
            ' The message includes the employee key; an exception here also stops the remaining
            ' assignments.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 45A either from its capture or, for periods whose category starts with "M", as 10%
    ''' of salary for the period's days. The result is capped at one daily rate per day and booked
    ''' entirely as taxable, and unlike 45 it is not added to PSGR or PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
      )
        Try
            Dim mCON = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            Dim mMAN = mANUALES
            Dim mPER = mPERIODO
            Dim Dvigente, DteriorB, Dias As Double
            Dim PosiblesDiasPeriodo, PosiblesDiasMes, Exento As Double
            ' Resetting first means a previous result does not survive when neither the capture
            ' nor the "M" rule applies.
            mCON.Item("45A").Total = 0
            mTRAB.LoadKardexBasico()
            Dias = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            '************************************************************************************
            Dvigente = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
            ' Days in this period, built the same way as the day count in p_45.
            Dvigente = Dvigente - mCON.Item("DAUS").Total + mCON.Item("DIASO").Total
            '************************************************************************************
            DteriorB = mMAN.Item("DVIG").AcumuladoMensual + mMAN.Item("DVAC").AcumuladoMensual + mMAN.Item("SEPD").AcumuladoMensual + mMAN.Item("DPEND").AcumuladoMensual
            DteriorB = DteriorB - mMAN.Item("DAUS").AcumuladoMensual - mMAN.Item("DIASO").AcumuladoMensual
            PosiblesDiasPeriodo = Dvigente + DteriorB
            ' The per-day cap is the UMA when AplicaUma is "SI", otherwise SalarioMinimoDf.
            ' Multiplied by the period days it bounds Total; e.g. 100 × 15 = 1500.
            Exento = IIf(mCON.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Exento = Exento * Dvigente
            If mCON.Item("45A").Capturado Then
                mCON.Item("45A").Total = mCON.Item("45A").Cap1
            Else
                ' Mid(…, 1, 1) tests the first character of the period category, and an empty
                ' category yields "" and skips this rule. Example: 300 × 15 × 0.1 = 450, which is
                ' below a cap of 1500.
                If Mid(mPER.Categoria, 1, 1) = "M" Then 'SI ES DE MANIOBRAS AUTOMATICO
                    mCON.Item("45A").Total = mTRAB.SueldoDiario * Dvigente * 0.1
                End If
            End If
            ' The cap applies to captured amounts as well as computed ones.
            If mCON.Item("45A").Total > Exento Then
                mCON.Item("45A").Total = Exento
            End If
            ' With Exento forced to zero, Gravado equals Total.
            mCON.Item("45A").Exento = 0
            mCON.Item("45A").Gravado = mCON.Item("45A").Total - mCON.Item("45A").Exento
        Catch Ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 46 from one of three captures and splits it according to the Subsidio_Incap
    ''' setting; when that setting is 0, nothing is touched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      )
        Try
            Dim mCON = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap <> 0 Then
                ' The first nonzero capture wins. Cap1 is days paid at 40% of the daily salary
                ' (300 × 0.4 × 3 = 360), Cap2 is days at full salary, and Cap3 is a fixed amount.
                ' With all three at zero, Total keeps its prior value.
                If mCON.Item("46").Cap1 <> 0 Then
                    mCON.Item("46").Total = mTRAB.SueldoDiario * 0.4 * mCON.Item("46").Cap1
                ElseIf mCON.Item("46").Cap2 <> 0 Then
                    mCON.Item("46").Total = mTRAB.SueldoDiario * mCON.Item("46").Cap2
                ElseIf mCON.Item("46").Cap3 <> 0 Then
                    mCON.Item("46").Total = mCON.Item("46").Cap3
                End If
                ' Setting 1 makes the amount fully taxable and setting 2 fully exempt; any other
                ' nonzero setting leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mCON.Item("46").Exento = 0
                    mCON.Item("46").Gravado = mCON.Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    mCON.Item("46").Exento = mCON.Item("46").Total
                    mCON.Item("46").Gravado = 0
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes 50 from the first nonzero capture and books it as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        )
        Try
            Dim mCON = mCONCEPTOS
            If mCON.Item("50").Cap1 <> 0 Then
                mCON.Item("50").Total = mCON.Item("50").Cap1
            ElseIf mCON.Item("50").Cap2 <> 0 Then
                mCON.Item("50").Total = mCON.Item("50").Cap2
            ElseIf mCON.Item("50").Cap3 <> 0 Then
                mCON.Item("50").Total = mCON.Item("50").Cap3
            End If
            ' PGR1 is incremented by Total even when no capture was set, so an existing Total is
            ' added again on every call.
            mCON.Item("PGR1").Total += mCON.Item("50").Total
            mCON.Item("50").Exento = 0
            mCON.Item("50").Gravado = mCON.Item("50").Total - mCON.Item("50").Exento
        Catch Ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_50 for concept 56B: the first nonzero capture sets Total, Total is added
    ''' into PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
     )
        Try
            Dim mCON = mCONCEPTOS
            If mCON.Item("56B").Cap1 <> 0 Then
                mCON.Item("56B").Total = mCON.Item("56B").Cap1
            ElseIf mCON.Item("56B").Cap2 <> 0 Then
                mCON.Item("56B").Total = mCON.Item("56B").Cap2
            ElseIf mCON.Item("56B").Cap3 <> 0 Then
                mCON.Item("56B").Total = mCON.Item("56B").Cap3
            End If
            mCON.Item("PGR1").Total += mCON.Item("56B").Total
            mCON.Item("56B").Exento = 0
            mCON.Item("56B").Gravado = mCON.Item("56B").Total - mCON.Item("56B").Exento
        Catch Ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into 890Z only when captured; otherwise Total stays as it was. No exempt/taxable
    ''' split is made and no accumulator is touched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        )
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim vm_890Z As Double
            If mCON.Item("890Z").Capturado Then
                mCON.Item("890Z").Total = mCON.Item("890Z").Cap1
            End If
        Catch Ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ajuste de 590 Z 
    ''' </summary>
    Public Function d_590Z_AJUSTE_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
     )
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            Dim vm_590Z As Double
            ' Only a captured 590Z changes: Cap1 becomes Total and nothing else is updated.
            If mCON.Item("590Z").Capturado Then
                mCON.Item("590Z").Total = mCON.Item("590Z").Cap1
            End If
        Catch Ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B as the tax attributable to concepts 08A, 31 and 31A when their Reglamento is
    ''' 86. For each payment, its monthly share is added to a monthly salary, and the extra tax over
    ''' the salary alone gives a rate. That rate is then applied to the whole payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim IMPUESTO113 As New CLS_IMPUESTOS
        Dim IMPUESTO114 As New CLS_IMPUESTOS
        Dim IMPUESTO115 As New CLS_IMPUESTOS
        Try
            Dim mCON = mCONCEPTOS
            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim SueldoDiario, ISRAnual, baseGravadoInicial, baseGravadoFinal, factorIsr86 As Double
            Dim ISRtotalBase86, ISRtotalAnual, ISRtotalProyectado86, ISRtotalMensual As Double
            ' Despite its name, this holds a 30-day monthly salary, which is the reference base
            ' for every extra-tax difference below.
            SueldoDiario = mTRABAJADOR.SueldoDiario * 30
            Dim ISRtotalBase86_ As Double = 0
            Dim ISRtotalProyectado86_ As Double = 0
            Dim ISRAnual_X_Mes_ As Double 'Se agrego para calcuar base proyectada y base isr 
            ' IMPUESTO113 is computed once; its ISPT is the salary-only tax subtracted in each
            ' branch, while IMPUESTO114 is recomputed for each payment before its ISPT is read.
            IMPUESTO113.CalculoReglamento113SinSubsEmp_(SueldoDiario)
            ' A captured 51B replaces the whole calculation.
            If mCON.Item("51B").Capturado Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            Else
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '   GRATIFICACIONES
                If mCON.Item("08A").Reglamento = 86 Then
                    baseGravadoInicial = mCON.Item("08A").Total
                    ' The monthly share of the payment is base / 365 × 30.4, added to the monthly
                    ' salary. Example: a base of 36500 gives 3040; with a salary of 9000,
                    ' IMPUESTO114 is evaluated on 12040.
                    ISRAnual = ((baseGravadoInicial / 365) * 30.4) + SueldoDiario
                    IMPUESTO114.CalculoReglamento113SinSubsEmp_(ISRAnual)
                    ISRtotalAnual = IMPUESTO114.ISPT - IMPUESTO113.ISPT
                    'BASE PROYECTA
                    ISRAnual_X_Mes_ = (baseGravadoInicial / 365) * 30.4
                    ' Rate = extra tax / monthly share, applied to the full base; e.g. an extra
                    ' tax of 304 over 3040 is 10%, so 36500 gives 3650. A zero share skips the
                    ' division. The 08A result is assigned here, while 31 and 31A accumulate into
                    ' a separate sum.
                    If ISRAnual_X_Mes_ <> 0 Then
                        ISRtotalProyectado86_ = (ISRtotalAnual / ISRAnual_X_Mes_) * baseGravadoInicial
                    Else
                        ISRtotalProyectado86_ = 0
                    End If
                    '-----------------------------------------------------------------------------------
                Else
                    ISRtotalProyectado86_ = 0
                End If
                'COMISIONES
                If mCON.Item("31").Reglamento = 86 Then
                    ' For 31, the exempt EX31 is taken off before the same method is applied, and
                    ' its result accumulates with that of 31A.
                    baseGravadoInicial = mCON.Item("31").Total - mCON.Item("EX31").Total 'Se le resta el concepto Exento 031
                    ISRAnual = ((baseGravadoInicial / 365) * 30.4) + SueldoDiario
                    IMPUESTO114.CalculoReglamento113SinSubsEmp_(ISRAnual)
                    ISRtotalAnual = IMPUESTO114.ISPT - IMPUESTO113.ISPT
                    'BASE PROYECTA
                    ISRAnual_X_Mes_ = ((baseGravadoInicial / 365) * 30.4)
                    If ISRAnual_X_Mes_ <> 0 Then
                        ISRtotalBase86_ += (ISRtotalAnual / ISRAnual_X_Mes_) * baseGravadoInicial
                    Else
                        ISRtotalBase86_ += 0
                    End If
                    '---------------------------------------------------------------------------------------
                Else
                    ISRtotalBase86_ += 0
                End If
                ' For 31A, the full Total is used as the base.
                If mCON.Item("31A").Reglamento = 86 Then
                    baseGravadoInicial = mCON.Item("31A").Total
                    ISRAnual = ((baseGravadoInicial / 365) * 30.4) + SueldoDiario
                    IMPUESTO114.CalculoReglamento113SinSubsEmp_(ISRAnual)
                    ISRtotalAnual = IMPUESTO114.ISPT - IMPUESTO113.ISPT
                    'BASE PROYECTA
                    ISRAnual_X_Mes_ = ((baseGravadoInicial / 365) * 30.4)
                    If ISRAnual_X_Mes_ <> 0 Then
                        ISRtotalBase86_ += (ISRtotalAnual / ISRAnual_X_Mes_) * baseGravadoInicial
                    Else
                        ISRtotalBase86_ += 0
                    End If
                Else
                    ISRtotalBase86_ += 0
                End If
                '-----------------------------------------------------------------------------------
                mCON.Item("51B").Total = ISRtotalBase86_ + ISRtotalProyectado86_
                ' The combined 08A, 31 and 31A result is floored at zero.
                If mCON.Item("51B").Total < 0 Then
                    mCON.Item("51B").Total = 0
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & Ex.Message)
        End Try
    End Function
    'Incluye  ISR SEGUN TABLA SALARIO  y ISR 
    Public Overridable Function d_51_ISPT_SegunTabla(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      )

        ' Delegates entirely to MOD_FUNCIONES.CalculaISRNominaSegunTabla; only the error handling
        ' is local.
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & Ex.Message)
        End Try

    End Function
    'Incluye  METODO 1 DE I.S.P.T MAS SUBSIDIO PARA EL EMPLEO Y CREDITO PARA EL SALARIO
    Public Overridable Function d_51_ISPT_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
     )

        Dim mTRAB As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mMAN As CLS_COLLECTION_CONCEPTOS
        Dim vm_RESTADOR As DataTable

        Dim LimiteInferior, CuotaFija, Excedente, BaseArt96, ISPT, Subsidio, Subsidio113, ISPT_113, PagoIsrSubsE, temp, PagoDebito As Double
        Dim Impuesto113, Impuesto114, Impuesto115 As CLS_TABLAS_IMPUESTOS
        Dim EmpleoSubsidio, SubsidioEmpleadoCompleto, SubsidioPendiente, BaseIsrTablaCalculoSubsidio As Double
        Dim DiasProyecta As Double

        Try
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO
            mMAN = mANUALES
            ' Projects the period's taxable income over DiasProyecta days, applies the monthly tax
            ' table (113) and the subsidy table (115), then scales the result back to the period's
            ' days. In a month-end period it instead taxes the actual month total and subtracts
            ' what earlier periods already recorded.
            DiasProyecta = gPARAMS02.DiasProyecta

            Dim DiasPdP, DiasPd, Ipt, Sub113, Tmp, SubsidioTemp, DiasProyectados As Double
            ' Current-period days include DIASC and subtract DAUS; unlike p_45, they exclude
            ' DIASO.
            DiasPd = mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total + mCON.Item("DIASC").Total 'CONSIDERAR LOS DIAS CREDITADOS
            DiasPd = DiasPd - mCON.Item("DAUS").Total
            '*********************************************************************************************
            DiasPdP = mMAN.Item("DVIG").AcumuladoMensual + mMAN.Item("SEPD").AcumuladoMensual + mMAN.Item("DPEND").AcumuladoMensual + mMAN.Item("DVAC").AcumuladoMensual + mMAN.Item("DIASC").AcumuladoMensual 'CONSIDERAR LOS DIAS CREDITADOS 'LO QUE SE TIENE EN DETALLE
            ' The same count, taken from the month-accumulated values of earlier periods.
            DiasPdP = DiasPdP - mMAN.Item("DAUS").AcumuladoMensual
            '*****
            DiasProyectados = DiasPd + DiasPdP
            '*********************************************************************************************

            If (mCON.Item("PGR1").Total + mCON.Item("PSGR").Total) > 0 Then
                ' This branch runs only when PGR1 + PSGR is positive; otherwise IMP1, SUBS and
                ' CRED are zeroed in the else branch.
                If mPER.IsMesFin Then
                    ' At month end the base is the actual month total, accumulated plus current
                    ' PGR1 and PSGR; e.g. 5000 + 3000 = 8000.
                    BaseIsrTablaCalculoSubsidio = IIf(DiasPd > 0, (mMAN.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total + mMAN.Item("PSGR").AcumuladoMensual + mCON.Item("PSGR").Total), 0)
                Else
                    ' Otherwise the month-to-date total is extended: (accumulated + current) /
                    ' DiasPd × DiasProyecta, e.g. 8000 / 15 × 30.4 ≈ 16213.33. IIf evaluates both
                    ' branches, so a DiasPd of 0 gives Infinity or NaN from Double division
                    ' without an exception, and the 0 branch is returned.
                    BaseIsrTablaCalculoSubsidio = IIf(DiasPd > 0, (mMAN.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total + mMAN.Item("PSGR").AcumuladoMensual + mCON.Item("PSGR").Total) / DiasPd * DiasProyecta, 0)

                End If


                ' A captured PGR1 replaces both the period total and the table base, with no
                ' projection; the first nonzero capture wins.
                If mCON.Item("PGR1").Cap1 <> 0 Then
                    mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                    BaseIsrTablaCalculoSubsidio = mCON.Item("PGR1").Total
                ElseIf mCON.Item("PGR1").Cap2 <> 0 Then
                    mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap2
                    BaseIsrTablaCalculoSubsidio = mCON.Item("PGR1").Total
                ElseIf mCON.Item("PGR1").Cap3 <> 0 Then
                    mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap3
                    BaseIsrTablaCalculoSubsidio = mCON.Item("PGR1").Total
                End If

                ' The 113 row gives the tax bracket and the 115 row's CuotaFija gives the subsidy;
                ' Excedente is stored as a percentage, hence the division by 100.
                Impuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIsrTablaCalculoSubsidio)
                Impuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIsrTablaCalculoSubsidio)
                Impuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIsrTablaCalculoSubsidio)
                LimiteInferior = Impuesto113.LimiteInferior
                CuotaFija = Impuesto113.CuotaFija
                Excedente = Impuesto113.Excedente / 100

                '**************************************************************************************
                ' BASE GRAVABLE X TABLA DE ISR MENSUAL ART 113 LISR
                '**************************************************************************************
                BaseArt96 = (BaseIsrTablaCalculoSubsidio - LimiteInferior) * Excedente + CuotaFija
                ' At month end, the IMP1 already recorded for the month is subtracted, leaving the
                ' remaining tax. Otherwise the monthly tax is prorated back to the period, e.g.
                ' 1200 / 30.4 × 15 ≈ 592.11.
                If mPER.IsMesFin Then
                    BaseArt96 = BaseArt96 - mMAN.Item("IMP1").AcumuladoMensual
                Else
                    BaseArt96 = BaseArt96 / DiasProyecta * DiasPd
                End If

                ' The computed value is written first so that a captured IMP1 can override it.
                mCON.Item("IMP1").Total = BaseArt96
                If mCON.Item("IMP1").Capturado Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                End If

                'SUBSIDIO
                mCON.Item("SUBS").Total = 0
                'CREDITO        
                SubsidioEmpleadoCompleto = Impuesto115.CuotaFija

                ' At month end, the table subsidy less the CRED already granted is spread over the
                ' period's Dias and multiplied by DiasPd. Other periods prorate by DiasProyecta,
                ' as IMP1 does.
                If mPER.IsMesFin Then
                    SubsidioEmpleadoCompleto = SubsidioEmpleadoCompleto - mMAN.Item("CRED").AcumuladoMensual
                    SubsidioEmpleadoCompleto = SubsidioEmpleadoCompleto / mPER.Dias * DiasPd
                Else
                    SubsidioEmpleadoCompleto = SubsidioEmpleadoCompleto / DiasProyecta * DiasPd
                End If

                ' A captured CRED overrides the computed subsidy in the same way.
                mCON.Item("CRED").Total = SubsidioEmpleadoCompleto
                If mCON.Item("CRED").Capturado Then
                    mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                End If
            Else
                mCON.Item("IMP1").Total = 0
                mCON.Item("SUBS").Total = 0
                mCON.Item("CRED").Total = 0

            End If


            ' Net = IMP1 − CRED. A positive net goes to 51 and a negative one to 51A as a negative
            ' amount; exactly zero writes neither, so both keep their previous values.
            PagoIsrSubsE = mCON.Item("IMP1").Total - mCON.Item("CRED").Total
            If PagoIsrSubsE > 0 Then
                mCON.Item("51").Total = PagoIsrSubsE
                mCON.Item("51A").Total = 0
            ElseIf PagoIsrSubsE < 0 Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = PagoIsrSubsE
            End If

            '************************************************************************
            ' INICIA AJUSTE AL ISR FIN DE MES  y MENSUAL
            '************************************************************************
            If mPER.IsMesFin And mCON.Item("PERC").Total > 0 Then

                '************************************************************************************************
                'Se Agrego condiciones para quitar los dias o posibles dias(PP)  del calculo de promedios (ISR Y PP)
                '************************************************************************************************
                Dim DiasMesFin As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                ' Day base for the month: DVIG, SEPD, DPEND and DVAC for this and earlier periods,
                ' minus DAUS and the absolute value of DINCAP (a negative DINCAP is flipped before
                ' being subtracted).
                Dim BaseProporcionAusentismos As Double = 0
                '************************************************************************************************
                'La base DIASPp de MES ANTES
                '************************************************************************************************
                BaseProporcionAusentismos += mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total
                'RESTA DE nuevos movimientos Faltas JUSTIFICADAS Y CON GOCE
                BaseProporcionAusentismos = BaseProporcionAusentismos - (mCON.Item("DAUS").Total + IIf(mCON.Item("DINCAP").Total < 0, mCON.Item("DINCAP").Total * -1, mCON.Item("DINCAP").Total))
                '************************************************************************************************
                'La base DIASPp de los Meses Anteriores
                '************************************************************************************************
                BaseProporcionAusentismos += mMAN.Item("DVIG").AcumuladoMensual + mMAN.Item("SEPD").AcumuladoMensual + mMAN.Item("DPEND").AcumuladoMensual + mMAN.Item("DVAC").AcumuladoMensual
                BaseProporcionAusentismos = BaseProporcionAusentismos - (mMAN.Item("DAUS").AcumuladoMensual + IIf(mMAN.Item("DINCAP").AcumuladoMensual < 0, mMAN.Item("DINCAP").AcumuladoMensual * -1, mMAN.Item("DINCAP").AcumuladoMensual))

                '************************************************************************************************
                ' SOLO EN EL PROCESO DE FIN DE MES, SI ISR PERIODO RESULTA NEGATIVO, NO AFECTA A EMPLEADO
                '************************************************************************************************
                If mTRAB.Aplica_Dev_ISR And mCON.Item("IMP1").Total < 0 Then
                    ' With Aplica_Dev_ISR and a negative IMP1, the amount moves to 800 as a
                    ' positive value and 51 is cleared. 51A becomes the CRED prorated to the day
                    ' base and negated; e.g. CRED 300 in a 30-day month with 28 days gives −280.
                    mCON.Item("800").Total = mCON.Item("IMP1").Total * -1

                    mCON.Item("51").Total = 0

                    '****************************************************
                    'PARA SUBSIDIO Y CREDITO CALCULADO EN TABLA SALARIOS
                    '****************************************************
                    mCON.Item("51A").Total = mCON.Item("CRED").Total / DiasMesFin * BaseProporcionAusentismos * -1
                    If mCON.Item("PERC").Total <= 0 Then
                        mCON.Item("IMP1").Total = 0
                        mCON.Item("CRED").Total = 0
                        mCON.Item("800").Total = 0
                    End If
                ElseIf mTRAB.Aplica_Dev_ISR = False And mCON.Item("IMP1").Total < 0 Then
                    ' Without Aplica_Dev_ISR, a negative IMP1 is dropped together with CRED, 51
                    ' and 51A.
                    mCON.Item("IMP1").Total = 0
                    mCON.Item("CRED").Total = 0
                    mCON.Item("51").Total = 0
                    mCON.Item("51A").Total = 0
                End If

            End If

            '************************************************************************
            ' EXTEMPORANEA ISR periodo
            '************************************************************************
            If mCON.Item("51").Capturado Then
                ' Captures for 51 and 51A are applied last, so they win over every computed value.
                ' 51A is checked second, so if both are captured, 51A's Cap1 stands and 51 is
                ' zero.
                mCON.Item("51").Total = mCON.Item("51").Cap1
                mCON.Item("51A").Total = 0
            End If

            If mCON.Item("51A").Capturado Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = mCON.Item("51A").Cap1
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try

    End Function
    'Incluye  METODO 1 DE I.S.P.T MAS SUBSIDIO PARA EL EMPLEO Y CREDITO PARA EL SALARIO
    Public Overridable Function d_51_ISPT_Proyecta(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
     )
        Dim mPER As CLS_PERIODO

        Try
            Dim mTRAB = mTRABAJADOR
            Dim mCON = mCONCEPTOS
            mPER = mPERIODO
            Dim mMAN = mANUALES
            Dim SECUENCIASPER As Integer = 0
            ' Spreads the remaining monthly tax evenly over the month's remaining periods,
            ' assuming the current PGR1 repeats in each of them. SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3 periods, this one included.
            SECUENCIASPER = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
            ' Flooring at 1 keeps the divisor positive when the current sequence is past
            ' SecuenciasMes.
            If SECUENCIASPER <= 0 Then SECUENCIASPER = 1
            Dim LimiteInferior, CuotaFija, Excedente, ISPT, BaseParaTabla, Subsidio, Subsidio113, ISPT_113 As Double
            Dim Impuesto113, Impuesto114, Impuesto115 As CLS_TABLAS_IMPUESTOS
            Dim EmpleoSubsidio, SubsidioEmpleadoCompleto, SubsidioPendiente As Double

            ' A captured PGR1 is used directly as the monthly base, with no repetition or
            ' accumulation.
            If mCON.Item("PGR1").Capturado Then
                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                BaseParaTabla = mCON.Item("PGR1").Total
            Else
                ' e.g. PGR1 2500 × 3 + 2500 accumulated = 10000.
                BaseParaTabla = mCON.Item("PGR1").Total * SECUENCIASPER + mMAN.Item("PGR1").AcumuladoMensual
            End If

            ' The tables are consulted only when this period's PGR1 is positive, even if earlier
            ' periods had income.
            If mCON.Item("PGR1").Total > 0 Then

                Impuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseParaTabla)
                Impuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseParaTabla)
                Impuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseParaTabla)
                If mCON.Item("IMP1").Capturado Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                Else
                    LimiteInferior = Impuesto113.LimiteInferior
                    CuotaFija = Impuesto113.CuotaFija
                    Excedente = Impuesto113.Excedente / 100
                    ' Monthly tax on the projected base, less what the month has already recorded
                    ' in IMP1.
                    ISPT = (BaseParaTabla - LimiteInferior) * Excedente + CuotaFija
                    mCON.Item("IMP1").Total = ISPT - mMAN.Item("IMP1").AcumuladoMensual
                End If

                If mCON.Item("CRED").Capturado Then
                    mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                Else
                    ' The subsidy is likewise the table 115 CuotaFija less the CRED already
                    ' granted.
                    SubsidioEmpleadoCompleto = Impuesto115.CuotaFija
                    mCON.Item("CRED").Total = SubsidioEmpleadoCompleto - mMAN.Item("CRED").AcumuladoMensual
                End If

                ' Both amounts are divided by the remaining periods, captured values included;
                ' e.g. a remaining tax of 900 over 3 periods gives 300.
                mCON.Item("IMP1").Total = mCON.Item("IMP1").Total / SECUENCIASPER
                mCON.Item("CRED").Total = mCON.Item("CRED").Total / SECUENCIASPER
            Else
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
                mCON.Item("SUBS").Total = 0
            End If

            Dim Subsidio_Mensual As Double

            'PAGO ISPT
            Dim val As Double = mCON.Item("IMP1").Total - mCON.Item("CRED").Total
            ' Same net split as in d_51_ISPT_: a positive net goes to 51, a negative one to 51A,
            ' and zero writes neither.
            If val > 0 Then
                mCON.Item("51").Total = val
                mCON.Item("51A").Total = 0
            ElseIf val < 0 Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = val
            End If
            '----------------------------------
            'EXTEMPORANEA 
            If mCON.Item("51").Capturado Then
                ' A captured 51 takes the first nonzero of Cap1 to Cap3. If all are zero, the
                ' computed 51 stays but 51A is still cleared. 51A captures are applied afterwards
                ' and win over 51.
                If mCON.Item("51").Cap1 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap1
                ElseIf mCON.Item("51").Cap2 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap2
                ElseIf mCON.Item("51").Cap3 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap3
                End If
                mCON.Item("51A").Total = 0
            End If

            If mCON.Item("51A").Capturado Then
                If mCON.Item("51A").Cap1 <> 0 Then
                    mCON.Item("51A").Total = mCON.Item("51A").Cap1
                ElseIf mCON.Item("51A").Cap2 <> 0 Then
                    mCON.Item("51A").Total = mCON.Item("51A").Cap2
                ElseIf mCON.Item("51A").Cap3 <> 0 Then
                    mCON.Item("51A").Total = mCON.Item("51A").Cap3
                End If
                mCON.Item("51").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try

    End Function
    'Incluye  METODO 1 DE I.S.P.T MAS SUBSIDIO PARA EL EMPLEO Y CREDITO PARA EL SALARIO PARA FINIQUITOS 
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal Operacion As String
      )
        Try
            ' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion through
            ' unchanged.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & Ex.Message)
        End Try
    End Function
#End Region


End Class
