' Computes single payroll concepts for one worker and one period: food vouchers, disability
' subsidy, net-wage adjustment, income tax, its regulation adjustments, a credit adjustment and
' the social-security contribution. Results are not returned; each method writes Total, Exento,
' Gravado or Saldo into entries of the shared concept collection, looked up by string code. The
' perception methods (45, 46, 50) add into PGR1, which the tax methods read as their taxable base,
' so the perceptions must run first. d_52_Imss reads 45's Total. Captured values (Cap1, then Cap2,
' then Cap3) usually replace computed ones. Each method catches its own exceptions, shows them in
' a message box and leaves the collection as far as it got.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_RALMEDOR
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Sets concept 45 from the captured Cap1, or else from daily wage × voucher days × a factor
    ''' chosen by worker type. It caps the result at the minimum wage × 15.2, rounds it to a whole
    ''' unit, splits it into exempt and taxed parts, and adds those parts to EXEN and PGR1. Example:
    ''' wage 200, 15 days, factor 0.1 gives 300. With a minimum wage of 100 the cap is 1520, so 300
    ''' stays. The exempt limit is 100 × 15 = 1500, so all 300 is exempt and PGR1 gains 0. mANUALES,
    ''' mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mD As Double
        Dim md15y26x15sm As Double
        Dim mValesAutomaticos As Double
        Dim mSueldoDiario As Double
        Dim mDiasTrabajados As Double
        Dim mValesCalculados As Double
        Dim mFACTOR As Double
        Dim mSM As Double
        Dim mSM15x26 As Double

        Dim mEXENTO As Double
        Dim mGRAVADO As Double

        Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS

            ' Voucher days are DVIG plus DVAC. The same count drives the automatic amount
            ' and the exempt limit below.
            mD = (mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total)

            ' The minimum wage for this worker and period is used twice: scaled by 15.2 as the
            ' cap, and later multiplied by the voucher days as the exempt limit.
            mSM = GetSalarioMinimo_( _
                                mTRABAJADOR_, _
                                mPERIODO_)


            '' limite para el calculo de VALES 
            mSM15x26 = mSM * 15.2#
            ' Math.Round on a Double rounds a midpoint to the even neighbour, so a cap of 1520.5
            ' becomes 1520.
            mSM15x26 = Math.Round(mSM15x26, 0)


            '' PRIMERO VERIFICAR SI ES CAPTURADO
            If mCONCEPTO("45").Capturado Then
                '' Vales capturados
                If mCONCEPTO("45").Cap1 <> 0 Then
                    ' A captured concept with Cap1 equal to zero gives zero vouchers, not the
                    ' automatic amount; Cap2 and Cap3 are not consulted here.
                    mValesCalculados = mCONCEPTO("45").Cap1
                Else
                    mValesCalculados = 0
                End If
            Else

                '' Vales Automaticos 
                If Mid$(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' A worker type whose trimmed first character is "S" uses ValesDespensaSp.
                    ' Every other type, including an empty one, falls to the ValesDespensaCp
                    ' branch.
                    mFACTOR = gPARAMS02.ValesDespensaSp
                    mValesCalculados = mTRABAJADOR_.SueldoDiario * mD * mFACTOR
                Else
                    mFACTOR = gPARAMS02.ValesDespensaCp
                    mValesCalculados = mTRABAJADOR_.SueldoDiario * mD * mFACTOR
                End If

            End If

            '' LIMITAR AL MONTO EXCENTO 
            If mValesCalculados > mSM15x26 Then
                ' The cap applies to captured amounts as well as automatic ones.
                mValesCalculados = mSM15x26
            End If


            '' redondear en caso de ser necesario
            If (mValesCalculados - Decimal.Truncate(CDec(mValesCalculados))) > 0.5 Then
                ' Only a fraction strictly above 0.5 rounds up: 10.6 becomes 11, while 10.5
                ' becomes 10. A negative amount has a negative fraction, so it is truncated toward
                ' zero.
                mValesCalculados = Decimal.Truncate(CDec(mValesCalculados)) + 1
            Else
                mValesCalculados = Decimal.Truncate(CDec(mValesCalculados))
            End If

            mCONCEPTO("45").Total = mValesCalculados

            '' Calcular EXENTO y GRAVADO
            mSM15x26 = mSM * mD

            ' mSM15x26 now holds the minimum wage × voucher days rather than the 15.2 cap.
            ' Example: total 1520, minimum wage 100, 12 days gives a limit of 1200, so 1200 is
            ' exempt and 320 is taxed.
            mEXENTO = IIf(mCONCEPTO("45").Total <= mSM15x26, mCONCEPTO("45").Total, mSM15x26)
            mCONCEPTO("EX49").Total = mEXENTO

            ''' SUMA DEPOSITO 
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX49").Total
            ' Both EXEN and PGR1 are increased with +=, so a second call in the same calculation
            ' adds the amounts again.
            mCONCEPTO("PGR1").Total += mCONCEPTO("45").Total - mCONCEPTO("EX49").Total

            mCONCEPTO("45").Exento = mEXENTO
            mCONCEPTO("45").Gravado = mCONCEPTO("45").Total - mCONCEPTO("45").Exento



        Catch ex As Exception
            ' The error is reported with the worker key and swallowed, so any totals already
            ' written stay as they are.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 46 takes the first nonzero capture. Cap1 counts days paid at 40% of the daily wage
    ''' (wage 300 and 5 days give 600); Cap2 or Cap3 is taken as a direct amount. With all three at
    ''' zero, Total keeps its prior value. The whole amount is taxed.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Dim mTRABAJADOR_ As CLS_TRABAJADORc


        Try

            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            If mCONCEPTO("46").Cap1 <> 0 Then
                mCONCEPTO("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * mCONCEPTO("46").Cap1
            ElseIf mCONCEPTO("46").Cap2 <> 0 Then
                mCONCEPTO("46").Total = mCONCEPTO("46").Cap2
            ElseIf mCONCEPTO("46").Cap3 <> 0 Then
                mCONCEPTO("46").Total = mCONCEPTO("46").Cap3
            End If

            ' PGR1 grows by 46's Total even when no capture changed it.
            mCONCEPTO("PGR1").Total += mCONCEPTO("46").Total

            '' EXENTO Y GRAVADO
            mCONCEPTO("46").Exento = 0
            mCONCEPTO("46").Gravado = mCONCEPTO("46").Total - mCONCEPTO("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 50 takes the first nonzero of Cap1, Cap2 and Cap3 as a direct amount and otherwise
    ''' keeps its prior Total. All of it is taxed and added to PGR1.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Dim mD As Integer
        Dim mVAC As Double
        Dim mSRI As Double
        Dim mPDT As Double
        Dim mTT As Double

        Try

            mCONCEPTO = mCONCEPTOS


            '' PRIMERO VERIFICAR SI ES CAPTURADO
            If mCONCEPTO("50").Cap1 <> 0 Then
                mCONCEPTO("50").Total = mCONCEPTO("50").Cap1
            ElseIf mCONCEPTO("50").Cap2 <> 0 Then
                mCONCEPTO("50").Total = mCONCEPTO("50").Cap2
            ElseIf mCONCEPTO("50").Cap3 <> 0 Then
                mCONCEPTO("50").Total = mCONCEPTO("50").Cap3
            End If

            mCONCEPTO("PGR1").Total += mCONCEPTO("50").Total

            '' EXENTO Y GRAVADO
            mCONCEPTO("50").Exento = 0
            mCONCEPTO("50").Gravado = mCONCEPTO("50").Total - mCONCEPTO("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 51B with extra tax for concept 31 when its Reglamento is 86. The method spreads the
    ''' taxed part of 31 as (taxed / 365) × 30.4 and taxes the monthly base plus that share. The
    ''' difference from the tax on the base alone, divided by the share, gives a rate that is
    ''' applied to the whole taxed amount. Example: taxed 3650 gives a share of 304. If the tax
    ''' difference is 30.4, the rate is 0.1 and 51B becomes 365.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Dim mDPMES As Integer
        Dim mSueldoDiarioIntegrado As Double
        Dim mIMPUESTO As Double
        Dim mImpuesto1 As Double
        Dim mImpuesto2 As Double
        Dim m51x As Double
        Dim mDif As Double
        Dim mGravadoCaptura As Double
        Dim mGravado As Double
        Dim mDiasGravado As Double
        Dim mTaPagarReeglamento86 As Double
        Dim mRI As New CLS_IMPUESTOS
        Dim mR1 As New CLS_IMPUESTOS
        Dim mR2 As New CLS_IMPUESTOS
        Try

            mCONCEPTO = mCONCEPTOS

            ' The monthly base is the daily wage times the days in the month of the period's start
            ' date, so a 31-day month multiplies the wage by 31.
            mDPMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            mSueldoDiarioIntegrado = (mTRABAJADOR.SueldoDiario * mDPMES)


            '' CALCULO DE NORMAL SIN REGLAMENTO 
            mRI.CalculoReglamento113_(mSueldoDiarioIntegrado)


            '' calcular impuesto segun regla a base del sueldo diario que traiga cargado 
            If mCONCEPTO("31").Reglamento = 86 Then

                ''GRAVADO TOTAL
                mGravadoCaptura = mCONCEPTO("31").Total - mCONCEPTO("EX31").Total

                '' GRAVADO DIARIO * 365
                mDiasGravado = (mGravadoCaptura / 365) * 30.4
                mTaPagarReeglamento86 = mSueldoDiarioIntegrado + mDiasGravado

                ''  CALCULO REGLAMENTO 86 
                mR1.CalculoReglamento113_(mTaPagarReeglamento86)


                '' OBTENER IMPUESTOS. 
                m51x = mR1.ISPT - mRI.ISPT

                '' DIFERENCIA DEL IMPUESTO X DIAS GRAVADOS 
                If mDiasGravado <> 0 Then
                    ' With no taxed amount the share is zero. This branch avoids dividing by it,
                    ' which would give NaN or Infinity, and sets the result to 0.
                    mImpuesto1 = m51x / mDiasGravado
                    '' IMPUESTO SOLO POR GRAVADO 
                    mImpuesto2 = (mGravadoCaptura * mImpuesto1)
                Else
                    mImpuesto2 = 0
                End If

                '' RESULTADO 
            Else
                '' DE LO CONTRARIO ASIGNARLE CERO 
                mImpuesto2 = 0
            End If

            ' 51B is overwritten here, not added to, and any capture on 51B is not consulted.
            mCONCEPTO("51B").Total = mImpuesto2

        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Looks up tax and subsidy for the PGR1 total, using the period's Tabla_Ispt as the table
    ''' name. A positive net amount goes to 51 as tax payable; otherwise 51A gets the net, which is
    ''' zero or negative. Example: tax 500 and subsidy 120 give 51 = 380 and 51A = 0.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Dim mBaseMensual As Double
        Dim mIMPUESTO As Double
        Dim mSUBSIDIO As Double
        Dim mN As Double

        Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            mPERIODO_ = mPERIODO

            mBaseMensual = mCONCEPTO("PGR1").Total
            mIMPUESTO = 0
            mSUBSIDIO = 0

            ' A zero or negative base skips the lookups, so IMP1, CRED, 51 and 51A all end at
            ' zero.
            If mBaseMensual > 0 Then
                mIMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBaseMensual)
                mSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBaseMensual)
            End If

            '' Captura de impuestos 
            mCONCEPTO("IMP1").Total = mIMPUESTO
            mCONCEPTO("CRED").Total = mSUBSIDIO

            ''Calculo de impuestos 
            mN = mCONCEPTO("IMP1").Total - mCONCEPTO("CRED").Total

            '' DEFINIMOS SI ES A PAGAR O A FAVOR 
            If mN > 0 Then

                '' IMPUESTO A CARGO 
                mCONCEPTO("51").Total = mN
                mCONCEPTO("51A").Total = 0

            Else
                '' IMPUESTO A FAVOR 
                mCONCEPTO("51").Total = 0
                ' When tax exactly equals subsidy, both 51 and 51A are 0.
                mCONCEPTO("51A").Total = mN
            End If

            ' Capturing 51 zeroes 51A. If every capture on 51 is zero, 51 keeps its computed
            ' value.
            If mCONCEPTO("51").Capturado Then
                mCONCEPTO("51A").Total = 0
                If mCONCEPTO("51").Cap1 <> 0 Then
                    mCONCEPTO("51").Total = mCONCEPTO("51").Cap1
                ElseIf mCONCEPTO("51").Cap2 <> 0 Then
                    mCONCEPTO("51").Total = mCONCEPTO("51").Cap2
                ElseIf mCONCEPTO("51").Cap3 <> 0 Then
                    mCONCEPTO("51").Total = mCONCEPTO("51").Cap3
                End If
            End If

            ' This block runs after the 51 block. When both concepts are captured, 51 ends at zero
            ' and 51A holds its capture.
            If mCONCEPTO("51A").Capturado Then
                mCONCEPTO("51").Total = 0
                If mCONCEPTO("51A").Cap1 <> 0 Then
                    mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap1
                ElseIf mCONCEPTO("51A").Cap2 <> 0 Then
                    mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap2
                ElseIf mCONCEPTO("51A").Cap3 <> 0 Then
                    mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try



    End Function

    ''' <summary>
    ''' Projects a monthly taxable base and applies the 113 table row to it. The tax is then scaled
    ''' back to the days worked in the month so far, minus the IMP1 already accumulated this month,
    ''' so each period withholds only the month-to-date difference. The subsidy follows the same
    ''' pattern with the 115 row's CuotaFija. Days are DVIG + DVAC + DPEND. Example for a later
    ''' period: PGR1 3000 plus 3000 accumulated, over 15 + 15 days, gives 200 per day, so the base
    ''' is 200 × 30.4166 = 6083.32.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)


        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTOa As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mGRAVADO As Double

        Dim mISPT As Double
        Dim mDiasTrabajados As Double
        Dim mTotalDiasAcumulados As Double
        Dim M113x As Double
        Dim M113y As Double
        Dim M113z As Double
        Dim M114z As Double
        Dim mN As Double

        Dim mTABLA1 As CLS_TABLAS_IMPUESTOS
        Dim mTABLA2 As CLS_TABLAS_IMPUESTOS
        Dim mTABLA3 As CLS_TABLAS_IMPUESTOS

        Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            mPERIODO_ = mPERIODO

            mCONCEPTOa = mANUALES

            'SE ACUMULA LO QUE LLEVE ADEMÁS DE LOS ACUMULADOS
            mDiasTrabajados = mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("DPEND").Total

            '' SE ACUMULA DE CUERDO A LOS ACUMULADOS MENSUALES y los DIAS PERIODO
            mTotalDiasAcumulados = mCONCEPTOa("DVIG").AcumuladoMensual + mCONCEPTOa("DPEND").AcumuladoMensual + mCONCEPTOa("DVAC").AcumuladoMensual

            '' CALCULO MENSUAL PROYECTADO
            '' SI ES EL PRIMER PERIODO 
            If mPERIODO_.IsMesInicio = True Then
                ' In the month's first period only this period's figures count: PGR1 3000 over 15
                ' days gives 6083.32. Zero days gives a zero base.
                If mDiasTrabajados > 0 Then
                    mGRAVADO = mCONCEPTO("PGR1").Total / mDiasTrabajados * 30.4166
                Else
                    mGRAVADO = 0
                End If



            Else
                '' SE CALCULA CON VARIOS DATOS
                '' EL GRAVADO QUE LLEVA EL PERIODO + ACUMULADO MENSUAL EN LAS PERCEPCIONES 
                '' ENTRE LOS DIAS DEL MES ACUMULADOS 
                mGRAVADO = mCONCEPTO("PGR1").Total + mCONCEPTOa("PGR1").AcumuladoMensual

                '' SI PUEDE CALCULARSE DIVIDIDO 
                If (mDiasTrabajados + mTotalDiasAcumulados) <> 0 Then
                    '' SE OBTIENE UNA MEDIA MENSUAL DEL GRAVADO 
                    '' obtiene diario 
                    mGRAVADO = mGRAVADO / (mDiasTrabajados + mTotalDiasAcumulados)
                    '' obteniendo y priyectando a MES 
                    mGRAVADO = mGRAVADO * 30.4166
                Else
                    ' When the period and the month's accumulation both have zero days, the base
                    ' is zero instead of a division by zero.
                    mGRAVADO = 0
                End If

            End If

            '' Solo si se mueve el Cap1 se esta moviendo en el periodo 
            ''Por estar directo se actualiza en el Total y solito se actualiza en el Acumulado
            If mCONCEPTO("PGR1").Cap1 <> 0 Then

                '' OBTENER EL PERIODO 
                mCONCEPTO("PGR1").Total = mCONCEPTO("PGR1").Cap1
                ' A captured PGR1 replaces this period's Total, and the base is rebuilt from this
                ' period alone, ignoring the monthly accumulation even in later periods.
                mGRAVADO = If(mDiasTrabajados > 0, (mCONCEPTO("PGR1").Total / mDiasTrabajados) * 30.4166, 0)

            ElseIf mCONCEPTO("PGR1").Cap2 <> 0 Then

                mCONCEPTO("PGR1").Total = mCONCEPTO("PGR1").Cap2
                mGRAVADO = If(mDiasTrabajados > 0, (mCONCEPTO("PGR1").Total / mDiasTrabajados) * 30.4166, 0)

            ElseIf mCONCEPTO("PGR1").Cap3 <> 0 Then

                mCONCEPTO("PGR1").Total = mCONCEPTO("PGR1").Cap3
                mGRAVADO = If(mDiasTrabajados > 0, (mCONCEPTO("PGR1").Total / mDiasTrabajados) * 30.4166, 0)

            End If


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''           EMPEZAMOS CALCULOS ISPT               ''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            mTABLA1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mGRAVADO)
            mTABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mGRAVADO)
            mTABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mGRAVADO)

            'IMPUESTOS SIN TRUNCAR
            M113x = mTABLA1.LimiteInferior
            M113y = mTABLA1.CuotaFija
            ' Excedente is a percentage, so it is divided by 100 before use. Example: base
            ' 6083.32, LimiteInferior 5000, Excedente 10, CuotaFija 300 gives 1083.32 × 0.1 + 300
            ' = 408.33.
            M113z = mTABLA1.Excedente / 100

            mISPT = (mGRAVADO - M113x) * M113z + M113y

            ' The projected tax is converted back to the days covered. Example for a later period:
            ' 408.33 / 30.4166 × 30 is 402.74; with 200 already accumulated, IMP1 is 202.74.
            If mPERIODO_.IsMesInicio = True Then
                '' LLENANDO Ispt proyectado 
                mCONCEPTO("IMP1").Total = (mISPT / 30.4166) * (mDiasTrabajados)
            Else
                '' LLENANDO Ispt proyectado 
                mCONCEPTO("IMP1").Total = (mISPT / 30.4166) * (mDiasTrabajados + mTotalDiasAcumulados) - mCONCEPTOa("IMP1").AcumuladoMensual

            End If
            '' Solo si se mueve el Cap1 se esta moviendo en el periodo 
            ''Por estar directo se actualiza en el Total y solito se actualiza en el Acumulado
            If mCONCEPTO("IMP1").Capturado Then

                ' IMP1 captures apply only when the concept is marked Capturado.
                If mCONCEPTO("IMP1").Cap1 <> 0 Then
                    mCONCEPTO("IMP1").Total = mCONCEPTO("IMP1").Cap1
                ElseIf mCONCEPTO("IMP1").Cap2 <> 0 Then
                    mCONCEPTO("IMP1").Total = mCONCEPTO("IMP1").Cap2
                ElseIf mCONCEPTO("IMP1").Cap3 <> 0 Then
                    mCONCEPTO("IMP1").Total = mCONCEPTO("IMP1").Cap3
                End If
            End If


            '' SUBSIDIO DE LA TABLA
            mCONCEPTO("SUBS").Total = 0
            ' SUBS and SUBN are cleared on every run.
            mCONCEPTO("SUBN").Total = 0

            ' The subsidy amount is the CuotaFija of the 115 table row chosen by the same
            ' projected base.
            M114z = mTABLA3.CuotaFija

            '' CALCULO DEL SUBSIDIO 
            If mPERIODO_.IsMesInicio = True Then
                mCONCEPTO("CRED").Total = (M114z / 30.4166) * (mDiasTrabajados)
            Else
                '' SUBSIDIO 
                mCONCEPTO("CRED").Total = (M114z / 30.4166) * (mDiasTrabajados + mTotalDiasAcumulados) - mCONCEPTOa("CRED").AcumuladoMensual

            End If

            '' Solo si se mueve el Cap1 se esta moviendo en el periodo 
            ''Por estar directo se actualiza en el Total y solito se actualiza en el Acumulado
            If mCONCEPTO("CRED").Cap1 <> 0 Then
                ' CRED captures apply whenever a Cap value is nonzero, without checking Capturado,
                ' unlike IMP1.
                mCONCEPTO("CRED").Total = mCONCEPTO("CRED").Cap1
            ElseIf mCONCEPTO("CRED").Cap2 <> 0 Then
                mCONCEPTO("CRED").Total = mCONCEPTO("CRED").Cap2
            ElseIf mCONCEPTO("CRED").Cap3 <> 0 Then
                mCONCEPTO("CRED").Total = mCONCEPTO("CRED").Cap3
            End If

            '' DEFINIMOS 
            mN = mCONCEPTO("IMP1").Total - mCONCEPTO("CRED").Total


            '' DEFINIMOS SI ES A PAGAR O A FAVOR 
            If mN > 0 Then
                '' IMPUESTO A CARGO 
                mCONCEPTO("51").Total = mN
                ' A net of exactly zero leaves both 51 and 51A at zero.
                mCONCEPTO("51A").Total = 0
            Else
                '' IMPUESTO A FAVOR 
                mCONCEPTO("51").Total = 0
                mCONCEPTO("51A").Total = mN
            End If

            '' Solo si se mueve el Cap1 se esta moviendo en el periodo 
            ''Por estar directo se actualiza en el Total y solito se actualiza en el Acumulado
            If mCONCEPTO("51").Capturado Then

                ' Here a captured 51 does not zero 51A, unlike d_51_ISPT_SegunTabla.
                If mCONCEPTO("51").Cap1 <> 0 Then
                    mCONCEPTO("51").Total = mCONCEPTO("51").Cap1
                ElseIf mCONCEPTO("51").Cap2 <> 0 Then
                    mCONCEPTO("51").Total = mCONCEPTO("51").Cap2
                ElseIf mCONCEPTO("51").Cap3 <> 0 Then
                    mCONCEPTO("51").Total = mCONCEPTO("51").Cap3
                End If
            End If

            ' 51A captures apply without checking Capturado and do not zero 51, so both concepts
            ' can hold values.
            If mCONCEPTO("51A").Cap1 <> 0 Then
                mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap1
            ElseIf mCONCEPTO("51A").Cap2 <> 0 Then
                mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap2
            ElseIf mCONCEPTO("51A").Cap3 <> 0 Then
                mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills 51B with the marginal-rate adjustment for concepts 30 and 21, using a fixed 30-day
    ''' month, and sums the two parts. Concept 30's part comes from 51B's Cap1 when 51B is captured,
    ''' or else from 51D's Cap1 when 51D is captured. In periods where IsEspecial is set and
    ''' IsEspecial2 is not, the method zeroes 51, 51A, IMP1 and CRED; that only holds if it runs
    ''' after the regular tax method.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS


        Dim mDPMES As Integer
        Dim mSueldoDiarioIntegrado As Double

        Dim mImpuesto1 As Double

        Dim mImpuesto3y21 As Double
        Dim mImpuesto2 As Double


        Dim m51x As Double
        Dim mGravadoCaptura As Double
        Dim mGravadoCaptura21 As Double
        Dim mDiasGravado As Double
        Dim mDiasGravado21 As Double
        Dim mTaPagarReeglamento86 As Double
        Dim mTaPagarReeglamento86_21 As Double


        Dim mRI As New CLS_IMPUESTOS
        Dim mR1 As New CLS_IMPUESTOS
        Dim mR2 As New CLS_IMPUESTOS

        Try

            mCONCEPTO = mCONCEPTOS

            ' The month is fixed at 30 days here, unlike the PTU variant, which uses the calendar
            ' month.
            mDPMES = 30

            mSueldoDiarioIntegrado = (mTRABAJADOR.SueldoDiario * mDPMES)

            '' CALCULO DE NORMAL SIN REGLAMENTO 
            mRI.CalculoReglamento113_(mSueldoDiarioIntegrado)

            '' calcular impuesto segun regla a base del sueldo diario que traiga cargado 
            If mCONCEPTO("30").Reglamento = 86 Then

                '' SI LLEVA AJUSTE 
                If mCONCEPTO("51B").Capturado Then
                    ' Only Cap1 is used, even when it is zero.
                    mImpuesto2 = mCONCEPTO("51B").Cap1
                Else
                    ''Si hay prevision 
                    If mCONCEPTO("51D").Capturado Then
                        mImpuesto2 = mCONCEPTO("51D").Cap1
                    Else
                        ''GRAVADO TOTAL
                        mGravadoCaptura = mCONCEPTO("30").Total - mCONCEPTO("EX30").Total
                        '' GRAVADO DIARIO * 365
                        mDiasGravado = (mGravadoCaptura / 365) * mDPMES
                        ' Example: taxed 3650 gives (3650 / 365) × 30 = 300, added to the monthly
                        ' base before the tax is recalculated.
                        mTaPagarReeglamento86 = mSueldoDiarioIntegrado + mDiasGravado
                        ''  CALCULO REGLAMENTO 86 
                        mR1.CalculoReglamento113_(mTaPagarReeglamento86)
                        '' OBTENER IMPUESTOS. 
                        m51x = mR1.ISPT - mRI.ISPT
                        '' DIFERENCIA DEL IMPUESTO X DIAS GRAVADOS 
                        If mDiasGravado <> 0 Then
                            mImpuesto1 = m51x / mDiasGravado
                            '' IMPUESTO SOLO POR GRAVADO 
                            mImpuesto2 = (mGravadoCaptura * mImpuesto1)
                        Else
                            mImpuesto2 = 0
                        End If
                    End If
                End If
            Else
                '' DE LO CONTRARIO ASIGNARLE CERO 
                mImpuesto2 = 0
            End If
            ''''Reglamento 86

            If mCONCEPTO("21").Reglamento = 86 Then

                ''GRAVADO TOTAL
                mGravadoCaptura21 = mCONCEPTO("21").Total - mCONCEPTO("EX21").Total

                '' GRAVADO DIARIO * 365
                mDiasGravado21 = (mGravadoCaptura21 / 365) * mDPMES
                mTaPagarReeglamento86_21 = mSueldoDiarioIntegrado + mDiasGravado21

                ''  CALCULO REGLAMENTO 86 
                mR2.CalculoReglamento113_(mTaPagarReeglamento86_21)


                '' OBTENER IMPUESTOS. 
                m51x = mR2.ISPT - mRI.ISPT

                '' DIFERENCIA DEL IMPUESTO X DIAS GRAVADOS 
                If mDiasGravado21 <> 0 Then
                    ' Concept 21 uses its own mR2 result but the same baseline mRI as concept 30.
                    mImpuesto1 = m51x / mDiasGravado21
                    '' IMPUESTO SOLO POR GRAVADO 
                    mImpuesto3y21 = (mGravadoCaptura21 * mImpuesto1)
                Else
                    mImpuesto3y21 = 0
                End If

                '' RESULTADO 
            Else
                '' DE LO CONTRARIO ASIGNARLE CERO 
                mImpuesto3y21 = 0

            End If

            ' The sum overwrites 51B, so whichever of this method and d_51B_AJUSTE_ISPT_ runs
            ' later decides 51B.
            mCONCEPTO("51B").Total = mImpuesto2 + mImpuesto3y21

            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then

                mCONCEPTO("51A").Total = 0
                mCONCEPTO("51").Total = 0
                mCONCEPTO("IMP1").Total = 0
                mCONCEPTO("CRED").Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies an effective rate to PGR3 and writes the result to 51C. The rate is the tax on the
    ''' monthly base (daily wage × days in the start month) divided by that base. Example: base 9000
    ''' and tax 900 give 10%, so PGR3 2000 yields 200. A base of zero or less leaves 51C untouched.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CLS_TRABAJADOR, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Dim mDPMES As Integer
        Dim mTotalGravadoPeriodo As Double
        Dim mSueldoDiarioIntegrado As Double
        Dim mPorcentaje As Double = 0
        Dim m51xx As Double

        Dim mR As New CLS_IMPUESTOS

        Try

            mCONCEPTO = mCONCEPTOS


            mDPMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            mSueldoDiarioIntegrado = (mTRABAJADOR.SueldoDiario * mDPMES)

            If mSueldoDiarioIntegrado > 0 Then

                mR.CalculoReglamento113_(mSueldoDiarioIntegrado)


                mPorcentaje = mR.ISPT / mSueldoDiarioIntegrado

                mTotalGravadoPeriodo = mCONCEPTO("PGR3").Total
                m51xx = mTotalGravadoPeriodo * mPorcentaje

                mCONCEPTO("51C").Total = m51xx

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 51D is changed: Cap3 equal to zero copies Cap1 into Total, and any nonzero
    ''' Cap3 sets Total to 0.01 whatever Cap1 holds. 51D's Capturado flag is also read by
    ''' d_51x_REGLAMENTO_86_.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            mCONCEPTO = mCONCEPTOS.Item("51D")

            If mCONCEPTO.Capturado Then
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
    ''' 51B takes the first nonzero of Cap1, Cap2 and Cap3; with all three at zero it keeps the
    ''' value an earlier method wrote.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS


        Try

            mCONCEPTO = mCONCEPTOS

            '' AJUSTE ISPT
            If mCONCEPTO("51B").Cap1 <> 0 Then
                mCONCEPTO("51B").Total = mCONCEPTO("51B").Cap1
            ElseIf mCONCEPTO("51B").Cap2 <> 0 Then
                mCONCEPTO("51B").Total = mCONCEPTO("51B").Cap2
            ElseIf mCONCEPTO("51B").Cap3 <> 0 Then
                mCONCEPTO("51B").Total = mCONCEPTO("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0. Otherwise each balance keyed "51C" is drawn down. If Saldo
    ''' exceeds Descuento, Descuento is added to Total and the rest becomes Saldo (500 and 200 give
    ''' +200 and 300 left). Otherwise the whole Saldo is added and Saldo becomes 0 (150 and 200 give
    ''' +150; 200 and 200 give +200).
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                      ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mG51C As Double
        Dim mSALDO As CLS_SALDOS
        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then

                    For Each mSALDO In mSALDOS

                        If mSALDO.ClaveConcepto = "51C" Then
                            mG51C = mSALDO.Saldo - mSALDO.Descuento
                            ' Total is increased with +=, so it builds on any 51C value already
                            ' set, such as one from d_51xx_REGLAMENTO_79_. With several matching
                            ' balances each adds to Total, but Saldo keeps only the last one's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(mG51C > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mG51C > 0, mG51C, 0)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 52 takes the first nonzero Cap, or 0. Otherwise the contribution is zero below
    ''' SalarioMinimoDf × 1.0452 (104.52 for a minimum of 100). Above that, five components are
    ''' computed from the newest dbPORCIMSS rates and summed. The filter date is written MM/dd/yyyy
    ''' in the invariant culture so that the DataTable date literal parses the same way on any
    ''' machine. The formulas use mSMGVx from gPARAMS02, not the GetSalarioMinimo_ result.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mIMSS As CLS_CONCEPTO

        Dim mEVDPixxxx As Double

        Dim aEVDP As Double = 0
        Dim aEVDPCF As Double = 0
        Dim aExcExcedente As Double = 0
        Dim aPrestacionesEnDinero As Double = 0

        Dim mSDIVDx As Double

        Dim mSMGVx As Double
        Dim mDV As Integer
        Dim mDP As Integer
        Dim mDI As Integer
        Dim mDiasCotizados As Integer

        Dim mROWS As DataRow()
        Dim D As DataRow

        Dim mPrimasDiarias As Double
        Dim mPercepcionesDiarias As Double
        Dim mPDT As Double
        Dim mCVT As Double
        Dim mCPT As Double
        Dim mIVT As Double
        Dim mCRPT As Double
        Dim mCVST As Integer
        Dim mIVST As Integer

        Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Dim mSMGV As Double

        Try

            mCONCEPTO = mCONCEPTOS

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            mSMGVx = gPARAMS02.SalarioMinimoDf

            mSMGV = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)

            mDV = mCONCEPTO("DVIG").Total

            mIMSS = mCONCEPTOS("52")

            '' VERIFICAR SI TRAE IMSS CALCULADO 
            If mIMSS.Capturado Then
                If mIMSS.Cap1 <> 0 Then
                    ''LLENANDO EL TOTAL MANUAL
                    mIMSS.Total = mIMSS.Cap1
                ElseIf mIMSS.Cap2 <> 0 Then
                    mIMSS.Total = mIMSS.Cap2
                ElseIf mIMSS.Cap3 <> 0 Then
                    mIMSS.Total = mIMSS.Cap3
                Else
                    mIMSS.Total = 0
                End If
            Else

                If mTRABAJADOR_.SueldoIntegrado < mSMGVx * 1.0452 Then
                    mCONCEPTO("52").Total = 0
                Else

                    mPrimasDiarias = (mCONCEPTO("DVAC").Total * mCONCEPTO("21").Total + mCONCEPTO("30").Total) / 365

                    mPercepcionesDiarias = (mCONCEPTO("10").Total + mCONCEPTO("19").Total + mCONCEPTO("18").Total + mCONCEPTO("17").Total + mCONCEPTO("45").Total) / mTRABAJADOR_.DiasTrabajados

                    mSDIVDx = mTRABAJADOR_.SueldoIntegrado

                    '' OBTENER DATOS 
                    mROWS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' Rates come from the newest dbPORCIMSS row dated on or before the period's
                    ' start. With no such row, every rate stays zero and the contribution totals zero.
                    If mROWS.Length > 0 Then
                        D = mROWS(0)

                        ' DBNull columns become 0. cvst and ivst are stored in Integers, so any
                        ' fractional value is rounded to a whole multiplier.
                        mCPT = IIf(IsDBNull(D("cpt")) = False, D("cpt"), 0)
                        mPDT = IIf(IsDBNull(D("pdt")) = False, D("pdt"), 0)
                        mCRPT = IIf(IsDBNull(D("crpt")) = False, D("crpt"), 0)
                        mIVT = IIf(IsDBNull(D("ivt")) = False, D("ivt"), 0)
                        mCVT = IIf(IsDBNull(D("cvt")) = False, D("cvt"), 0)
                        mCVST = IIf(IsDBNull(D("cvst")) = False, D("cvst"), 0)
                        mIVST = IIf(IsDBNull(D("ivst")) = False, D("ivst"), 0)
                    End If

                    ' Contribution days are DVIG + DPEND + DVAC + DPXP. DAUS days are added only
                    ' to the excess, fixed-quota and cash-benefit parts. Integer storage rounds
                    ' fractional day totals.
                    mDiasCotizados = (mDV + mCONCEPTO("DPEND").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("DPXP").Total)
                    mDP = (mCONCEPTO("DAUS").Total)
                    mDI = (mCONCEPTO("DINCAP").Total)

                    ' This part charges only the wage above 3 × the minimum. Example: SDI 500,
                    ' minimum 100, cpt 1.1, 15 days gives (500 − 300) × 0.011 × 15 = 33. Below 3 ×
                    ' the minimum the result is negative and is clamped to 0.
                    mEVDPixxxx = (mSDIVDx - (mSMGVx * 3)) * (mCPT / 100) * (mDiasCotizados + mDP)

                    If mEVDPixxxx < 0 Then
                        mEVDPixxxx = 0
                    End If

                    aEVDPCF = mSDIVDx * (mPDT / 100) * (mDiasCotizados + mDP)
                    aPrestacionesEnDinero = mSDIVDx * (mCRPT / 100) * (mDiasCotizados + mDP)

                    ' The wage base is capped at mIVST × the minimum (25 × 100 = 2500); lower
                    ' wages use SueldoIntegrado itself. The CVT part below applies the same rule
                    ' with mCVST.
                    If mTRABAJADOR_.SueldoIntegrado >= mIVST * mSMGVx Then
                        aEVDP = mSMGVx * mIVST * (mIVT / 100) * mDiasCotizados
                    Else
                        aEVDP = mTRABAJADOR_.SueldoIntegrado * (mIVT / 100) * mDiasCotizados
                    End If

                    If mTRABAJADOR_.SueldoIntegrado >= mCVST * mSMGVx Then
                        aExcExcedente = mSMGVx * mCVST * (mCVT / 100) * mDiasCotizados
                    Else
                        aExcExcedente = mTRABAJADOR_.SueldoIntegrado * (mCVT / 100) * mDiasCotizados
                    End If

                    If mEVDPixxxx < 0 Then
                        mEVDPixxxx = 0
                    End If

                    ' 52A is reset to zero only on this computed path; captured or below-threshold
                    ' cases leave it unchanged.
                    mCONCEPTO("52").Total = mEVDPixxxx + aEVDPCF + aPrestacionesEnDinero + aEVDP + aExcExcedente
                    mCONCEPTO("52A").Total = 0

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function

End Class
