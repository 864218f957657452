' Computes a departing worker's settlement by running, in a fixed order, the day counts, earnings,
' tax base, balance applications, settlement concepts, deductions and final totals, most of them
' inherited from CLS_FENDAZO. Each step reads and writes CLS_CONCEPTO entries by key in the shared
' mCONCEPTOS collection, such as "32", "32A", "33", "49Y", "49Z", "PGR1", "IMP1", "CRED", "51" and
' "51A", so later steps see what earlier ones wrote. Most settlement concepts here follow one
' pattern: when the concept is marked Capturado, the first nonzero of Cap1, Cap2 and Cap3 sets
' Total; otherwise Total is derived from mFINIQUITO and the worker's daily salary. Each method in
' this class catches its own exceptions and shows them in a message box, so
' ProcesarCalculoFiniquito moves on to the next step after one of them fails.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement formulas built on CLS_FENDAZO. ProcesarCalculoFiniquito runs the full chain for a
''' departing worker, and the p_ and d_ methods here fill concepts that are later taken from
''' mFINIQUITO.
''' </summary>
Public Class CLS_FENDAZO_fin
    Inherits CLS_FENDAZO


    ''' <summary>
    ''' Fills concept "32". When it is captured, Cap1 is a day count multiplied by SueldoDiario,
    ''' while Cap2 or Cap3 is taken as a ready amount. When it is not captured, mFINIQUITO is
    ''' checked in priority order: indemnity amount, then months at 30 days each, then days. Cap1
    ''' then records the equivalent day count. For example, IndemnizacionMeses 3 with SueldoDiario
    ''' 500 gives Cap1 90 and Total 45000. The captured branch leaves Exento and Gravado untouched.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO32 As CLS_CONCEPTO
        Try
            'GRATIFICACION RETIRO
            mCONCEPTO32 = mCONCEPTOS("32")
            If mCONCEPTO32.Capturado = True Then
                If mCONCEPTO32.Cap1 <> 0 Then
                    mCONCEPTO32.Total = mCONCEPTO32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO32.Cap2 <> 0 Then
                    mCONCEPTO32.Total = mCONCEPTO32.Cap2
                ElseIf mCONCEPTO32.Cap3 <> 0 Then
                    mCONCEPTO32.Total = mCONCEPTO32.Cap3
                Else
                    mCONCEPTO32.Total = 0
                End If
            Else
                ' If the amount, months and days are all zero, Total keeps whatever value it
                ' already had, and Gravado below copies that value.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Converts the fixed amount back to days of salary so that Cap1 means days in
                    ' every branch, e.g. 15000 / 500 = 30.
                    mCONCEPTO32.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO32.Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTO32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO32.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTO32.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
                ' In the derived case the whole amount is treated as taxable, with nothing exempt.
                mCONCEPTO32.Exento = 0
                mCONCEPTO32.Gravado = mCONCEPTO32.Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "32A" with the same captured/derived pattern as p_32_GratificacionRetiro, but
    ''' from the Antiguedad amount, months and days of mFINIQUITO. For example, AntiguedadDias 20
    ''' with SueldoDiario 400 gives Cap1 20 and Total 8000. When all three are zero, Total is left
    ''' as it was and is copied to Gravado.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO32 As CLS_CONCEPTO

        Try
            'INDEMNIZACION
            mCONCEPTO32 = mCONCEPTOS("32A")
            If mCONCEPTO32.Capturado = True Then
                If mCONCEPTO32.Cap1 <> 0 Then
                    mCONCEPTO32.Total = mCONCEPTO32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO32.Cap2 <> 0 Then
                    mCONCEPTO32.Total = mCONCEPTO32.Cap2
                ElseIf mCONCEPTO32.Cap3 <> 0 Then
                    mCONCEPTO32.Total = mCONCEPTO32.Cap3
                Else
                    mCONCEPTO32.Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTO32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO32.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTO32.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTO32.Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTO32.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTO32.Exento = 0
                mCONCEPTO32.Gravado = mCONCEPTO32.Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "33". The daily base is capped at twice the minimum wage returned by
    ''' GetSalarioMinimo_. In the derived case the total is base × PrimaAntiguedad days × the
    ''' worker's Antiguedad. For example, a minimum wage of 100 and SueldoDiario 350 give a base of
    ''' 200, and with PrimaAntiguedad 12 and Antiguedad 5 the Total is 12000. With SueldoDiario 180
    ''' the base stays 180 and the Total is 10800. Gravado is set to Total in both branches, and
    ''' Exento is not touched.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO33 As CLS_CONCEPTO
        Dim mSalarioMinimo As Double

        Try
            'PRIMA POR ANTIGUEDAD
            mCONCEPTO33 = mCONCEPTOS("33")
            ' Read once up front because both the captured Cap1 case and the derived case compare
            ' SueldoDiario against twice this value.
            mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTO33.Capturado = True Then
                If mCONCEPTO33.Cap1 <> 0 Then
                    ' In the captured case Cap1 is only days × base and is not multiplied by
                    ' Antiguedad, unlike the derived case below.
                    If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                        mCONCEPTO33.Total = mCONCEPTO33.Cap1 * (mSalarioMinimo * 2)
                    Else
                        mCONCEPTO33.Total = mCONCEPTO33.Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTO33.Cap2 <> 0 Then
                    mCONCEPTO33.Total = mCONCEPTO33.Cap2
                ElseIf mCONCEPTO33.Cap3 <> 0 Then
                    mCONCEPTO33.Total = mCONCEPTO33.Cap3
                Else
                    mCONCEPTO33.Total = 0
                End If
                mCONCEPTO33.Gravado = mCONCEPTO33.Total
            Else
                If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                    ' Cap1 stores the days per year of seniority, not the total days paid.
                    mCONCEPTO33.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTO33.Total = ((mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTO33.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTO33.Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                End If
                mCONCEPTO33.Gravado = mCONCEPTO33.Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept "49Y". Captured Cap values are taken as amounts, with no multiplication by
    ''' salary. Otherwise the balance keyed "64" in mSALDOS supplies the Total. If that balance is
    ''' Nothing, Total is left unchanged. The chain calls this after fnAplicaSaldoSyDeducciones, so
    ''' it reads the balance in the state that step leaves it.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOS_PERCEPCIONES As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO49 As CLS_CONCEPTO

        Try
            '49Y-LIQ  CAJA DE AHORRO
            mCONCEPTO49 = mCONCEPTOS("49Y")
            mCONCEPTOS_PERCEPCIONES = mCONCEPTOS
            If mCONCEPTO49.Capturado = True Then
                If mCONCEPTO49.Cap1 <> 0 Then
                    mCONCEPTO49.Total = mCONCEPTO49.Cap1
                ElseIf mCONCEPTO49.Cap2 <> 0 Then
                    mCONCEPTO49.Total = mCONCEPTO49.Cap2
                ElseIf mCONCEPTO49.Cap3 <> 0 Then
                    mCONCEPTO49.Total = mCONCEPTO49.Cap3
                Else
                    mCONCEPTO49.Total = 0
                End If
            Else
                If mSALDOS("64") IsNot Nothing Then
                    mCONCEPTO49.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept "49Z" only from captured Cap values. When the concept is not captured, nothing
    ''' is derived, and Total keeps whatever earlier steps set.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOS_PERCEPCIONES As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO49 As CLS_CONCEPTO

        Try
            '49Z-LIQ  INTERESES CAJA DE AHORRO
            mCONCEPTO49 = mCONCEPTOS("49Z")
            mCONCEPTOS_PERCEPCIONES = mCONCEPTOS
            If mCONCEPTO49.Capturado = True Then
                If mCONCEPTO49.Cap1 <> 0 Then
                    mCONCEPTO49.Total = mCONCEPTO49.Cap1
                ElseIf mCONCEPTO49.Cap2 <> 0 Then
                    mCONCEPTO49.Total = mCONCEPTO49.Cap2
                ElseIf mCONCEPTO49.Cap3 <> 0 Then
                    mCONCEPTO49.Total = mCONCEPTO49.Cap3
                Else
                    mCONCEPTO49.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the settlement income tax. It builds a monthly taxable base from PGR1 and then
    ''' applies table 113 as (base − LimiteInferior) × Excedente% + CuotaFija. It subtracts the
    ''' CuotaFija from table 115 as credit and splits the net result between "51" (positive) and
    ''' "51A" (zero or negative). For example, a base of 10000 with a limit of 9000, a rate of 20
    ''' and a fixed fee of 1000 gives a tax of 1200. A credit of 200 then leaves 51 = 1000 and 51A =
    ''' 0, while a credit of 1500 leaves 51 = 0 and 51A = −300.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mLIMITE_INFERIOR_1 As Double
        Dim mCUOTA_FIJA_1 As Double
        Dim mEXEDENTE_1 As Double
        Dim mIMPUESTO_1 As Double
        Dim mCREDITO_SALARIO As Double
        Dim mIMPUESTO_PAGAR As Double
        Dim mPGRAV_1 As Double
        Dim mTABLAS_IMPUESTOS1, mTABLAS_IMPUESTOS2, mTABLAS_IMPUESTOS3 As CLS_TABLAS_IMPUESTOS
        Dim mPERIODOs As CLS_PERIODO

        'Para los detalles
        Dim mCONCEPTOS_PC As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_PC As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_PC As CLS_TRABAJADORc = Nothing

        Try
            ' Assigned first inside the Try so the catch block can put the worker's Clave into the
            ' message.
            mTRABAJADOR_PC = mTRABAJADOR
            'GENERACION 51 ISPT
            'FORMULA

            mCONCEPTOS_PC = mCONCEPTOS
            mPERIODOs = mPERIODO
            mANUALES_PC = mANUALES

            'Tabla 113: Impuesto unico de trabajo 2012
            'Tabla 114: Subsidio al empleo 2012
            'Tabla 115: Credito al salario 2012

            mPGRAV_1 = mCONCEPTOS_PC("PGR1").Total + mANUALES_PC("PGR1").AcumuladoMensual
            ' A nonzero Cap on PGR1 replaces PGR1.Total and also replaces the base built from the
            ' accumulated monthly amount. It is projected to a month over the days worked, DVIG +
            ' DVAC + DPEND, as the class's provisions count them.
            Dim mDIAS As Double = mCONCEPTOS_PC("DVIG").Total + mCONCEPTOS_PC("DVAC").Total + mCONCEPTOS_PC("DPEND").Total
            If mCONCEPTOS_PC("PGR1").Cap1 <> 0 Then
                mCONCEPTOS_PC("PGR1").Total = mCONCEPTOS_PC("PGR1").Cap1
                ' Example: Cap1 6000 over 15 days gives 400 per day, and 400 × 30.4166 ≈ 12166.64
                ' becomes the monthly base. The Cap branches drop the annual AcumuladoMensual that
                ' the plain base adds.
                mPGRAV_1 = ((mCONCEPTOS_PC("PGR1").Total / mDIAS) * 30.4166)
            ElseIf mCONCEPTOS_PC("PGR1").Cap2 <> 0 Then
                mCONCEPTOS_PC("PGR1").Total = mCONCEPTOS_PC("PGR1").Cap2
                mPGRAV_1 = ((mCONCEPTOS_PC("PGR1").Total / mDIAS) * 30.4166)
            ElseIf mCONCEPTOS_PC("PGR1").Cap3 <> 0 Then
                mCONCEPTOS_PC("PGR1").Total = mCONCEPTOS_PC("PGR1").Cap3
                mPGRAV_1 = ((mCONCEPTOS_PC("PGR1").Total / mDIAS) * 30.4166)
            End If

            'TABLA 113
            mTABLAS_IMPUESTOS1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGRAV_1)

            'TABLA 114
            mTABLAS_IMPUESTOS2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGRAV_1)

            'TABLA 115
            mTABLAS_IMPUESTOS3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGRAV_1)

            'FORMULA DE ISR EN FINIQUITOS

            '3 Calculo de impuesto por tabla
            mLIMITE_INFERIOR_1 = mTABLAS_IMPUESTOS1.LimiteInferior
            mCUOTA_FIJA_1 = mTABLAS_IMPUESTOS1.CuotaFija
            ' The table stores the marginal rate as a percentage, so 21.36 becomes 0.2136.
            mEXEDENTE_1 = mTABLAS_IMPUESTOS1.Excedente / 100
            ' The marginal rate applies only to the part above the bracket's lower limit, and the
            ' bracket's fixed fee is then added on top.
            mIMPUESTO_1 = ((mPGRAV_1 - mLIMITE_INFERIOR_1) * mEXEDENTE_1) + mCUOTA_FIJA_1
            'CONCEPTO ESPECIAL IMPUESTO 1

            mCONCEPTOS_PC("IMP1").Total = mIMPUESTO_1
            ' A captured IMP1 replaces the computed tax with its first nonzero Cap. If all three
            ' Caps are zero, the computed tax stays.
            If mCONCEPTOS_PC("IMP1").Capturado = True Then
                If mCONCEPTOS_PC("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS_PC("IMP1").Total = mCONCEPTOS_PC("IMP1").Cap1
                ElseIf mCONCEPTOS_PC("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS_PC("IMP1").Total = mCONCEPTOS_PC("IMP1").Cap2
                ElseIf mCONCEPTOS_PC("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS_PC("IMP1").Total = mCONCEPTOS_PC("IMP1").Cap3
                End If
            End If
            ' Subsidy concepts are cleared. The table 114 result fetched above is not applied
            ' anywhere here, so the table 115 credit is the only reduction of the tax.
            mCONCEPTOS_PC("SUBS").Total = 0
            mCONCEPTOS_PC("SUBN").Total = 0

            '5	Credito de salario
            mCREDITO_SALARIO = mTABLAS_IMPUESTOS3.CuotaFija

            mCONCEPTOS_PC("CRED").Total = mCREDITO_SALARIO

            ' Unlike IMP1 and 51, the CRED override does not check Capturado, so any nonzero Cap
            ' replaces the table credit.
            If mCONCEPTOS_PC("CRED").Cap1 <> 0 Then
                mCONCEPTOS_PC("CRED").Total = mCONCEPTOS_PC("CRED").Cap1
            ElseIf mCONCEPTOS_PC("CRED").Cap2 <> 0 Then
                mCONCEPTOS_PC("CRED").Total = mCONCEPTOS_PC("CRED").Cap2
            ElseIf mCONCEPTOS_PC("CRED").Cap3 <> 0 Then
                mCONCEPTOS_PC("CRED").Total = mCONCEPTOS_PC("CRED").Cap3
            End If

            ' Uses the possibly overridden IMP1 and CRED totals, not the raw table values, so
            ' manual captures flow into 51 and 51A.
            mIMPUESTO_PAGAR = mCONCEPTOS_PC("IMP1").Total - mCONCEPTOS_PC("CRED").Total

            ' A net result of exactly zero takes the Else branch and sets both 51 and 51A to zero.
            If mIMPUESTO_PAGAR > 0 Then
                mCONCEPTOS_PC("51").Total = mIMPUESTO_PAGAR
                mCONCEPTOS_PC("51A").Total = 0
            Else
                mCONCEPTOS_PC("51").Total = 0
                mCONCEPTOS_PC("51A").Total = mIMPUESTO_PAGAR
            End If

            ' A captured 51 replaces the computed tax payable. 51A is not recalculated afterwards,
            ' so both can end up nonzero.
            If mCONCEPTOS_PC("51").Capturado = True Then

                If mCONCEPTOS_PC("51").Cap1 <> 0 Then
                    mCONCEPTOS_PC("51").Total = mCONCEPTOS_PC("51").Cap1
                ElseIf mCONCEPTOS_PC("51").Cap2 <> 0 Then
                    mCONCEPTOS_PC("51").Total = mCONCEPTOS_PC("51").Cap2
                ElseIf mCONCEPTOS_PC("51").Cap3 <> 0 Then
                    mCONCEPTOS_PC("51").Total = mCONCEPTOS_PC("51").Cap3
                End If
            End If

            ' 51A is overridden whenever any Cap is nonzero, with no Capturado check, and the Cap
            ' value is used as given, with its sign unchanged.
            If mCONCEPTOS_PC("51A").Cap1 <> 0 Then
                mCONCEPTOS_PC("51A").Total = mCONCEPTOS_PC("51A").Cap1
            ElseIf mCONCEPTOS_PC("51A").Cap2 <> 0 Then
                mCONCEPTOS_PC("51A").Total = mCONCEPTOS_PC("51A").Cap2
            ElseIf mCONCEPTOS_PC("51A").Cap3 <> 0 Then
                mCONCEPTOS_PC("51A").Total = mCONCEPTOS_PC("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR_PC.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Runs the whole settlement in an order that the later steps depend on. Day counts run first,
    ''' then earnings and their totals, then exempt and taxable amounts, then the saldo application,
    ''' the savings-fund liquidation, the tax and the other deductions, and finally the provisions,
    ''' totals, cheque, rounding and the 2% step. LiqPrestamos is forwarded only to
    ''' fnAplicaSaldoSyDeducciones. Every step receives the same mCONCEPTOS, so the result is left
    ''' in that collection and nothing is returned.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            With Me
                'CALCULO DIAS
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' d_51_ISPT_FIN later reads DVIG, DVAC and DPEND from mCONCEPTOS to project a
                ' captured PGR1 to a month, so the day and pending-day steps must stay ahead of
                ' it.
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'CALCULO  DE PERCEPCIONES
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)    'SUELDO NORMAL
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   'SEPTIMO DIA
                .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'BONIFICACION ANUAL 
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)    'CUARTOS EXTRAS
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   'DIAS PENDIENTES
                .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'COMISIONES
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)   'HORAS EXTRAS
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'ANTICIPO DE SUELDO
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'GRATIFICACIONES
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'RETROACTIVO
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'TURNOS DOBLES
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'COMPENSACIONES
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'PRIMA DOMINICAL
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'VACACIONES
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'VACACIONES PROPORCIONALES
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)    'PRIMA VACACIONAL
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)   'PRIMA VACACIONAL PROPORCIONAL
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'PREMIO POR PRODUCTIVIDAD
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OTRAS PERCEPCIONES
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AYUDA RENTA
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'OTRAS PERCEPCIONES
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'AGUINALDO PROPORCIONAL
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'PTU
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'GRATIFICACION RETIRO
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'PTU
                ' These three are the only steps that read mFINIQUITO, the settlement's indemnity
                ' and seniority inputs. They run before the c_PERC_PERCEPCIONES_ step below.
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)    'GRATIFICACION RETIRO
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)    'INDEMNIZACION
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'GRATIFICACION RETIRO
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)    'PRIMA DE ANTIG
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)    'PREMIO_PUNTUALIDAD
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'PREMIO_ASISTENCIA
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   'FONDO_AHORRO
                .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'VALES_DESPENSA
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'SUBSIDIO POR INCAPACIDAD
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AJUSTE AL SUELDO NETO
                ' The first earnings total. It is computed again at the end after the provisions
                ' and deductions have run.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'TOTAL PERCEPCIONES
                '-----------------------------------------------------------
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The exempt steps run before PGR1 so that the taxable figure can be built from
                ' them.
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51_ISPT_FIN takes PGR1.Total as its base, so this must come before the tax
                ' step.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The "F" argument and LiqPrestamos are passed through to the inherited balance
                ' step. It runs ahead of p_49Y_LiquidacionCajaAhorro, which then reads balance
                ' "64" as this step leaves it.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Caja de ahorro liquidation runs after the PGR1 step, so its amounts are not part
                ' of that taxable base.
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) 'LIQUIDACION CAJA DE AHORRO
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) 'LIQUIDACION INTERESES CAJA DE AHORRO

                'CALCULO DE DEDUCCIONES
                'BASE ISPT
                .d_51_ISPT_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'IMPUESTO
                ' The rule-based adjustments run after d_51_ISPT_FIN and work on the 51/51A values
                ' it set.
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'REGLAMENTO
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'REGLAMENTO
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'AJUSTE AL CREDITO TRIMESTRAL
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'IMSS
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'VALES DE DESPENSA
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES) 'FONDO DE AHORRO
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PENSION ALIMENTICIA
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'INFONAVIT
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AJUSTE
                .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '56B
                .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'INFONAVIT
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FONACOT
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CUOTA SINDICAL
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ALIMENTOS
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ANTICIPO SUELDO DESCUENTO
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'DESCUENTO DE PRESTAMO DE FONDO DE AHORRO
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'HABITACION
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'CxC EMPLEADOS
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'GAFETES
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS PAGADOS EXEC S. PUNT S. ASIS
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'AJUSTE AL SUELDO NETO
                .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OTROS DESCUENTOS
                .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Horas no laboradas

                ' Provisions are computed after all deductions and before the final totals.
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PROVISION DE AGUINALDO
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PROVISION DE VACACIONES
                ' Totals are recomputed here so that they include everything changed since the
                ' first earnings total.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque step follows the final earnings and deductions totals, and rounding
                ' and the 2% step come last.
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Cheque nomina electronica
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This is the last step of the chain, so it sees the concepts after rounding.
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Calculo del 2%

            End With

        Catch ex As Exception
            ' This catch handles failures outside the individual methods' own Try blocks, such as
            ' a failure in an inherited step, and stops the rest of the chain.
            MessageBox.Show("CLS_FENDAZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub
End Class
