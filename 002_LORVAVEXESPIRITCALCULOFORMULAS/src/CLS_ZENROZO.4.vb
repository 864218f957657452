' Each method here computes one perception concept for one worker and one payroll period. It reads
' day counts and captured amounts from the shared concepts collection by string key, and reads
' limits and factors from the global parameter object gPARAMS02. It writes the concept's Total and
' its Exento/Gravado split back into the same collection. Several methods add into running totals
' such as PGR2 and EXEN with +=, so each should run only once per calculation. p_44Z_LIQFAEMPTRAB_
' reads and then zeroes the totals of 44, 44A and 28, so it must run after whatever fills them.
' Any exception is shown in a message box and swallowed, and writes already made stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ZENROZO : Implements I_FORMULARIO

#Region "PERCEPCIONES PARTE II"
    'TIPO01
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Declared without a return type, so the function returns Nothing; all output goes into
        ' the concept objects.
        Try

            ' A captured entry uses Cap1 as a day count times the daily wage, or failing that Cap2
            ' as a ready amount. For example, Cap1 = 15 with SueldoDiario 200 gives 3000.
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else
                ' When not captured, Cap1 is still read as a day count, so an empty Cap1 gives a
                ' zero total.
                mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)

            End If

            'CONTROL DE CLS_EXENTO
            Dim mFoudepEX As Double = (gPARAMS02.SalarioMinimoZona * 30) - mANUALES("EX30").AcumuladoAnual
            ' The yearly exempt limit is 30 zone minimum wages less what EX30 has already
            ' accumulated this year. With a wage of 100 and 2500 accumulated, 500 remains exempt.
            ' A negative remainder is clamped to 0.
            mFoudepEX = IIf(mFoudepEX < 0, 0, mFoudepEX)
            ' A spent limit becomes 0.01 instead of 0, so the split below still goes through the
            ' capped branch and the full amount less one cent is taxed.
            If mFoudepEX = 0 Then mFoudepEX = 0.01

            ' Amounts above the remaining limit split into exempt and taxed parts. With 800
            ' against a limit of 500, EX30 = 500, PGR2 grows by 300, Exento = 500 and Gravado =
            ' 300.
            If mCONCEPTOS("30").Total > mFoudepEX Then
                mCONCEPTOS("EX30").Total = mFoudepEX
                ' PGR2 is accumulated with += rather than assigned, so it must be reset elsewhere
                ' before a new calculation, or repeated calls add again.
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = mFoudepEX
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' Within the limit, the whole amount is exempt and PGR2 grows by zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            ' The error is only displayed, so EX30 and PGR2 may already be updated when a later
            ' step fails.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    'TIPO02
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Returns Nothing; results are written into the concepts collection.
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lPERIODO = mPERIODO
            Dim mCON = mCONCEPTOS

            'PREPARACION DE VARIABLES
            If mCON("31").Capturado = True Then
                ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3 as the amount.
                ' If none is set, the total is zero. If the entry is not captured, Total keeps
                ' whatever value it already held.
                If mCON("31").Cap1 <> 0 Then
                    mCON("31").Total = mCON("31").Cap1
                ElseIf mCON("31").Cap2 <> 0 Then
                    mCON("31").Total = mCON("31").Cap2
                ElseIf mCON("31").Cap3 <> 0 Then
                    mCON("31").Total = mCON("31").Cap3
                Else
                    mCON("31").Total = 0
                End If
            End If

            ' The exempt limit is 15 times the value returned by GetSalarioMinimo_ for this worker
            ' and period. With a value of 100 the limit is 1500.
            Dim mFoudepEX As Double = GetSalarioMinimo_(lTRABAJADOR, lPERIODO) * 15

            ' Same exempt/taxed split as the first method. For example, 2000 against 1500 gives
            ' EX31 = 1500, PGR2 += 500 and Gravado = 500. PGR2 is again accumulated.
            If mCON("31").Total > mFoudepEX Then
                mCON("EX31").Total = mFoudepEX
                mCON("PGR2").Total += (mCON("31").Total - mCON("EX31").Total)

                mCON("31").Exento = mFoudepEX
                mCON("31").Gravado = mCON("31").Total - mCON("31").Exento
            Else
                mCON("EX31").Total = mCON("31").Total
                mCON("PGR2").Total += (mCON("31").Total - mCON("EX31").Total)

                mCON("31").Exento = mCON("31").Total
                mCON("31").Gravado = mCON("31").Total - mCON("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    'TIPO03
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Returns Nothing; the result is left in concept 40.
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lPERIODO = mPERIODO
            Dim lPARAMS = gPARAMS02
            Dim mCON = mCONCEPTOS

            ' The cap uses the SalarioMinimoDf parameter. The zone wage read on the next line is
            ' not used in this method.
            Dim lSMDOL As Double = lPARAMS.SalarioMinimoDf
            Dim lSMZON As Double = lPARAMS.SalarioMinimoZona

            Dim mDNOM As Double = mCON("DNOM").Total
            ' The cap is one minimum wage per payroll day (DNOM). For example, 100 × 15 days gives
            ' a cap of 1500.
            Dim mTOPE As Double = lSMDOL * mDNOM

            Dim mFALTA As Double
            Dim mPSOCIAL As Double
            Dim mDIASF As Double
            Dim CON As CLS_CONCEPTO

            CON = mCONCEPTOS("40")

            ' A captured value in Cap1 bypasses the exclusion list, the factors, the cap and the
            ' absence check below.
            If CON.Capturado = True Then
                CON.Total = CON.Cap1
            Else

                ' The exclusion list is matched as ",key,", so the parameter string needs a comma
                ' on both sides of every key. A match returns before Exento and Gravado are set,
                ' leaving the concept's previous values.
                If InStr(lPARAMS.Trab_p_punt, "," & lTRABAJADOR.Clave.Trim & ",") Then
                    Exit Function
                End If

                'INCLUYE VIGENCIA ****
                Select Case gPARAMS02.PagoVigencia
                    Case "NO"
                        ' The days to pay are DVIG + SEPD + DPEND. DAUS is subtracted only when
                        ' PagoVigencia is exactly "NO".
                        mFALTA = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Case Else
                        mFALTA = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                End Select


                'CATEGORIA DE PAGO
                Select Case Mid(lPERIODO.Categoria, 1, 1)
                    ' The divisor comes from the first letter of the period category: Q gives 15
                    ' and S gives 7. Any other letter leaves 0, which disables the per-period
                    ' factor below.
                    Case "Q" : mPSOCIAL = 15
                    Case "S" : mPSOCIAL = 7
                End Select

                'APLICABLE CUANDO EMPIEZA EL MES (CONGELADO)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                    'ESTA APLICACION ES SOLO PARA EL PRIMER PERIODO DEL MES
                    If lPERIODO.IsMesInicio = True Then

                        'PRIORIZAMOS PRIMER FACTOR POR DIAS
                        If lPARAMS.PremioPuntualidadCp > 0 Then
                            ' A per-day factor takes priority: minimum wage × factor × days. For
                            ' example, 100 × 0.1 × 15 days = 150.
                            CON.Total = (lSMDOL * lPARAMS.PremioPuntualidadCp * mFALTA) 'NO APLICA DIVISION ENTRE DIAS DEL MES
                            'DE NO EXISTIR PRIMER FACTOR, APLICAMOS EL SEGUNDO FACTOR POR DIA
                        ElseIf lPARAMS.PremioPuntualidadCc > 0 And mPSOCIAL > 0 Then
                            ' Otherwise a per-period amount is prorated by the divisor. For
                            ' example, 600 / 15 × 15 days = 600.
                            CON.Total = ((lPARAMS.PremioPuntualidadCc / mPSOCIAL) * mFALTA)
                        End If

                    End If

                Else 'APLICABLE PARA QUINCENAL/SEMANAL SINDICALIZADO

                    If lPERIODO.IsBimestreInicio = True Then

                        'PRIORIZAMOS PRIMER FACTOR POR DIAS
                        If lPARAMS.PremioPuntualidadSp > 0 Then
                            ' Same two-factor priority as the "C" branch, using the Sp and Sc
                            ' parameters.
                            CON.Total = (lSMDOL * lPARAMS.PremioPuntualidadSp * mFALTA) 'NO APLICA DIVISION ENTRE DIAS DEL MES
                            'DE NO EXISTIR PRIMER FACTOR, APLICAMOS EL SEGUNDO FACTOR POR DIA
                        ElseIf lPARAMS.PremioPuntualidadSc > 0 And mPSOCIAL > 0 Then
                            CON.Total = ((lPARAMS.PremioPuntualidadSc / mPSOCIAL) * mFALTA)
                        End If

                    End If

                End If


                'CONTROL DEL TOPE
                If CON.Total >= mTOPE Then
                    ' The >= test clamps to the cap, and an amount exactly at the cap is
                    ' unchanged.
                    CON.Total = mTOPE
                End If

                'SI TIENE DIAS FALTADOS, NO TIENE PREMIO
                mDIASF = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASR").Total
                ' Any DIASF or DIASR days cancel the bonus after the cap. This check is not
                ' applied to captured amounts.
                If mDIASF <> 0 Then
                    CON.Total = 0
                End If

            End If

            ' The whole bonus is taxed, in both the captured and computed paths.
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    'TIPO04
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Returns Nothing. Unlike the punctuality method, this method does not check for a
        ' month-start or bimestre-start period.
        Try
            Dim lTRABAJADOR = mTRABAJADOR

            Dim lPARAMS = gPARAMS02
            Dim lSMDOL = lPARAMS.SalarioMinimoDf
            Dim lSMZON = lPARAMS.SalarioMinimoZona

            Dim mDNOM As Double = mCONCEPTOS("DNOM").Total
            ' The cap is SalarioMinimoDf times payroll days, the same as concept 40.
            Dim mTOPE As Double = lSMDOL * mDNOM

            Dim mFALTA As Double
            Dim mPDEDU As Double
            Dim mDIASF As Double
            Dim CON As CLS_CONCEPTO

            'VERIFICA SI CONCEPTO FUE CAPTURADO
            CON = mCONCEPTOS("41")
            ' A captured value in Cap1 skips the exclusion list, the factors and the cap.
            If CON.Capturado = True Then
                CON.Total = CON.Cap1
            Else

                'LISTA DE EXCEPCION
                If InStr(lPARAMS.Trab_p_asis, "," & lTRABAJADOR.Clave.Trim & ",") Then
                    Exit Function
                End If

                'INCLUYE VIGENCIA ****
                If lPARAMS.PagoVigencia = "NO" Then
                    ' Day count as in the punctuality method: DAUS is subtracted only when
                    ' PagoVigencia is "NO".
                    mFALTA = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                Else
                    mFALTA = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                End If

                'PORCENTAJE DE DEDUCCION
                Select Case Mid(mPERIODO.Categoria, 1, 1)
                    ' Q gives 15 and S gives 7. Any other category leaves 0, which blocks the
                    ' per-period factors below.
                    Case "Q" : mPDEDU = 15
                    Case "S" : mPDEDU = 7
                End Select

                'ASIGNACION DE CONCEPTOS
                CON.Total = 0

                'GENERACION DEL CONCEPTO: NO SE PUEDE OBTENER ALGUNO DE LOS SIGUIENTES CONCEPTOS
                '31	DIAS DE AUSENTISMO	(NO SUMAR) ***
                '35   DIAS VACACIONES    (NO SUMAR) ***

                If mCONCEPTOS("DAUS").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total = 0 Then

                    'APLICABLE CUANDO EMPIEZA EL MES (CONGELADO)
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        'PRIORIZAMOS PRIMER FACTOR POR DIAS
                        If lPARAMS.PremioAsistenciaCp > 0 Then
                            ' For category "C", the per-day factor Cp comes first and the
                            ' per-period Cc is the fallback.
                            CON.Total = (lSMDOL * lPARAMS.PremioAsistenciaCp * mFALTA) 'NO APLICA DIVISION ENTRE DIAS DEL MES
                        Else
                            'DE NO EXISTIR PRIMER FACTOR, APLICAMOS EL SEGUNDO FACTOR POR DIA
                            If lPARAMS.PremioAsistenciaCc > 0 And mPDEDU > 0 Then
                                CON.Total = ((lPARAMS.PremioAsistenciaCc / mPDEDU) * mFALTA)
                            End If
                        End If

                    Else '-SEGUNDO FACTOR PRIORIZADO PARA SEMANAL-QUINCENAL

                        If lPARAMS.PremioAsistenciaSc > 0 Then
                            ' For other categories the priority is reversed: the per-period Sc
                            ' comes first. If Sc is set but the divisor is 0, Total stays 0 and Sp
                            ' is not tried.
                            If mPDEDU <> 0 Then CON.Total = ((lPARAMS.PremioAsistenciaSc / mPDEDU) * mFALTA)
                        Else
                            'DE NO EXISTIR EL SEGUNDO FACTOR, APLICAMOS EL PRIMER FACTOR
                            If lPARAMS.PremioAsistenciaSp > 0 Then
                                CON.Total = (lSMDOL * lPARAMS.PremioAsistenciaSp * mFALTA)
                            End If
                        End If

                    End If

                    'CONTROL DEL TOPE
                    If CON.Total >= mTOPE Then
                        ' The cap is applied only inside the zero-absence branch, and a total at
                        ' the cap is left as is.
                        CON.Total = mTOPE
                    End If

                End If

            End If

            ' The full bonus is taxed.
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    'TIPO04
    Public Function p_41A_PremioAsistenciaMensual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Returns Nothing; only concept 41A is touched.
        Try

            Dim lTRABAJADOR = mTRABAJADOR
            Dim lPERIODO = mPERIODO

            Dim CON As CLS_CONCEPTO

            CON = mCONCEPTOS("41A")

            ' The captured amount is loaded only in a month-start period. Otherwise Total keeps
            ' its prior value, yet Exento and Gravado are still recomputed from it.
            If CON.Capturado = True And lPERIODO.IsMesInicio = True Then
                CON.Total = CON.Cap1
            End If

            ' Fully taxed: Gravado equals Total.
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PremioAsistenciaMensual : " & ex.Message)
        End Try
    End Function

    'TIPO04
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal MOD_CALCULO As String)
        ' Returns Nothing. MOD_CALCULO = "F" switches to the settlement behaviour, which drops
        ' DVAC days and zeroes non-settlement amounts.
        Try

            Dim txtDENOM As Double = 0
            Dim txtFALTA As Double = 0
            Dim txtINCAP As Double = 0

            'LUGAR DONDE SE INICIALIZAR LA VARIABLE
            Dim DPER As Integer 'Dias del Mes
            Dim MONTO As Double
            Dim lTOPE As Double
            '*************************************

            Dim PTOTAL As Double

            Dim FALTA As Double
            Dim INCAP As Double
            Dim NOSUMAFALTA As Double
            Dim PORC As Double
            Dim lCONS As String


            '/*INICIALIZAMOS VARIABLES*/
            Dim lPERIODO = mPERIODO
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS

            Dim lSM As Double = gPARAMS02.SalarioMinimoZona

            ' DVAC days are counted both in the cap prorating and in the fund days, except under
            ' "F".
            INCAP = lCONCEPTOS("DVAC").Total

            'LIQUIDACION DEL PRIMER MES
            If MOD_CALCULO = "F" Then INCAP = 0

            '/*TOPE DEL CONCEPTO*/
            lTOPE = lSM * 30.4 * 10 * 0.13

            '/*PORCIONAMOS EL TOPE*/
            lTOPE = (lTOPE / 30) * (lCONCEPTOS("DNOM").Total + INCAP + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DIASO").Total)


            'OBTENEMOS LA CANTIDAD DE DIAS POR MES
            DPER = lPERIODO.Dias

            '	/*VERIFIICAMOS SI EL CLS_CONCEPTO FUE CAPTURADO*/

            '	/*SI NO FUE CAPTURADO*/
            '	/*VERIFICAMOS LA EXCEPCION POR DEPARTAMENTO*/

            If mCONCEPTOS("42").Capturado = True Then

                ' A captured Cap1 becomes the amount directly and is never compared with the cap.
                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1

                MONTO = mCONCEPTOS("42").Total

                ' In settlement mode, a concept not flagged IsFiniquito is zeroed in all three
                ' captures and in Total, and marked as not captured.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                    MONTO = 0
                    mCONCEPTOS("42").Cap1 = MONTO
                    mCONCEPTOS("42").Cap2 = MONTO
                    mCONCEPTOS("42").Cap3 = MONTO
                    mCONCEPTOS("42").Total = MONTO
                    mCONCEPTOS("42").Capturado = 0
                End If

                ' The captured amount is entirely exempt.
                mCONCEPTOS("42").Exento = MONTO
                mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

            Else

                ' Department and position exclusion lists use the ",key," match. An excluded
                ' worker exits before Total, EX42 and EXEN are written.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                    Exit Function
                End If

                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & lTRABAJADOR.ClavePuesto.Trim & ",") Then
                    Exit Function
                End If

                '	/*/*POR FALTAS MENOS PROPORCIONES*/
                '	/*PASAMOS AL PERSONAL BAJA SIN AGUINALDO, YA FUE CONSIDERADO FALTA EN EL MES*/
                '-	/*NOMINA CLS_DIAS NORMALES*/
                '-	/*MAS AGUINALDOS*/
                '-	/*MAS SEPERACION DE PROCESO*/
                '-	/*MAS PENDIENTES*/
                PTOTAL = lCONCEPTOS("DVIG").Total + INCAP + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total

                '-	/*INCLUIMOS INCAPACIDAD Y AUSENTISMO PARA LAS PROPORCIONES POR FALTAS*/
                FALTA = INCAP + lCONCEPTOS("DIASC").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("SEPD").Total
                ' Only DAUS days not covered by DIASO count against the fund.
                NOSUMAFALTA = lCONCEPTOS("DAUS").Total - lCONCEPTOS("DIASO").Total

                '-	/*SACAMOS EL DIFERENCIA DE DIAS*/
                PTOTAL = (lCONCEPTOS("DVIG").Total) + FALTA - NOSUMAFALTA

                '-	/*VALIDA QUE EL PTOTAL NO SE NEGATIVO*/
                If PTOTAL <= 0 Then PTOTAL = 0

                '-	/*PARAMETRIZACION DEL PORCENTAJE*/
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' The rate comes from the first letter of TipoTrabajador: "S" uses
                    ' FondoAhorroSp and anything else FondoAhorroCp.
                    PORC = gPARAMS02.FondoAhorroSp
                Else
                    PORC = gPARAMS02.FondoAhorroCp
                End If

                '-	/*FORMULA DEL FONDO DE AHORRO*/
                MONTO = mTRABAJADOR.SueldoDiario * PTOTAL * PORC
                '-	/*GUARDAMOS EL ULTIMO CALCULO*/
                lCONCEPTOS("42").Cap1 = PTOTAL
                ' Cap1 keeps the day count used, and Total the uncapped amount. For example, wage
                ' 200 × 15 days × 0.13 gives 390.
                lCONCEPTOS("42").Total = MONTO

                '*****************************************
                'LIQUIDACION DEL PRIMER MES
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                    ' Settlement mode without the IsFiniquito flag zeroes the amount before the
                    ' cap is checked.
                    MONTO = 0
                    mCONCEPTOS("42").Cap1 = MONTO
                    mCONCEPTOS("42").Cap2 = MONTO
                    mCONCEPTOS("42").Cap3 = MONTO
                    mCONCEPTOS("42").Total = MONTO
                    mCONCEPTOS("42").Capturado = 0
                End If
                '*****************************************

                '-	/*CONTROL DEL TOPE*/
                If MONTO > lTOPE Then
                    ' Only the computed amount is capped, at the prorated monthly limit.
                    MONTO = lTOPE
                End If

            End If

            '/*CARGAMOS MONTO AL CLS_CONCEPTO*/
            lCONCEPTOS("42").Total = MONTO

            '*SE AGREGO EL EX42 PARA SUMAR AL TOTAL EXENTO
            lCONCEPTOS("EX42").Total = MONTO
            ' EXEN is accumulated with +=, so it must be cleared elsewhere before each
            ' calculation, or a repeated call counts the fund twice.
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX42").Total

            ' The fund is treated as fully exempt, so Gravado always comes out 0 here.
            lCONCEPTOS("42").Exento = MONTO
            lCONCEPTOS("42").Gravado = lCONCEPTOS("42").Total - lCONCEPTOS("42").Exento

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'TIPO06
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Returns Nothing; the refund amount is left in concept 44.
        Try
            'PREPARACION DE VARIABLES
            Dim mANU = mANUALES

            Dim CON As CLS_CONCEPTO
            CON = mCONCEPTOS("44")
            ' A captured entry takes the first nonzero of Cap1 to Cap3, else 0.
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                ' Without a capture, the refund is the saldo under key "54". If that lookup gives
                ' Nothing, Total keeps its prior value.
                If mSALDOS("54") IsNot Nothing Then
                    CON.Total = mSALDOS("54").Saldo
                End If
            End If

            ' The refund is recorded as neither exempt nor taxed.
            CON.Exento = 0
            CON.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    'TIPO06
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Returns Nothing. This mirrors the previous method for concept 44A and saldo key "54A".
        Try
            'PREPARACION DE VARIABLES
            Dim mANU = mANUALES

            Dim CON As CLS_CONCEPTO
            CON = mCONCEPTOS("44A")
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                ' When saldo "54A" is absent, Total is left as it was.
                If mSALDOS("54A") IsNot Nothing Then
                    CON.Total = mSALDOS("54A").Saldo
                End If
            End If

            CON.Exento = 0
            CON.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the refunds into concept 44Z, so concepts 44, 44A and 28 must already hold their
    ''' totals.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS

            ' A captured entry takes the first nonzero of Cap1 to Cap3. If all three are zero,
            ' Total is left unchanged rather than set to 0.
            If CON("44Z").Capturado = True Then
                If CON("44Z").Cap1 <> 0 Then
                    CON("44Z").Total = CON("44Z").Cap1
                ElseIf CON("44Z").Cap2 <> 0 Then
                    CON("44Z").Total = CON("44Z").Cap2
                ElseIf CON("44Z").Cap3 <> 0 Then
                    CON("44Z").Total = CON("44Z").Cap3
                End If
            Else
                ' Without a capture, the settlement is the sum of 44, 44A and 28. For example,
                ' 1200 + 1200 + 300 gives 1500 + 1200 = 2700.
                CON("44Z").Total = CON("44").Total + CON("44A").Total + CON("28").Total
            End If

            ' The three source totals are zeroed in every path, so the amounts are carried only by
            ' 44Z and not paid twice. Rerunning the source methods afterwards would refill them.
            CON("44").Total = 0
            CON("44A").Total = 0
            CON("28").Total = 0

            ' The combined amount is recorded as neither exempt nor taxed.
            CON("44Z").Exento = 0
            CON("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    'TIPO05
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '/*INICIALIZAMOS VARIABLES*/

        Try

            'PREPARACION DE VARIABLES
            Dim lPERIODO = mPERIODO
            ' Returns Nothing. The voucher amount goes to 45, and its exempt part to 49.
            Dim lTRABAJADOR As CLS_TRABAJADORc : lTRABAJADOR = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS : mCON = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS : mANU = mANUALES

            Dim lTOPE As Double
            Dim mPARAPA As Double

            'DIAS PAGADOS AL PERIODO
            Dim mFALTA As Double = mCON("DVIG").Total + mCON("DVAC").Total + mCON("SEPD").Total + mCON("DPEND").Total
            ' Paid days are DVIG + DVAC + SEPD + DPEND, less only those DAUS days not covered by
            ' DIASO.
            mFALTA -= (mCON("DAUS").Total - mCON("DIASO").Total) 'SOLO SE RESTAN LAS AUSENCIAS SIN SUELDO
            ' A worker hired inside the period is instead counted from the hire date to the period
            ' end inclusive. For example, hired on the 10th with the period ending on the 15th
            ' gives 6 days.
            If lTRABAJADOR.FechaIngreso >= lPERIODO.FechaInicial And lTRABAJADOR.FechaIngreso <= lPERIODO.FechaFinal Then
                mFALTA = DateDiff(DateInterval.Day, lTRABAJADOR.FechaIngreso, lPERIODO.FechaFinal) + 1
            End If

            'DIAS PAGADOS AL MES CALENDARIO
            Dim mFAACU As Double = mANU("DVIG").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual
            ' The same day count is taken from the monthly accumulations of earlier periods.
            mFAACU -= (mANU("DAUS").AcumuladoMensual - mANU("DIASO").AcumuladoMensual) 'SOLO SE RESTAN LAS AUSENCIAS SIN SUELDO

            'SUMATORIA DE DIAS PAGADOS (ACTUAL MAS ACUMULADO MENSUAL PREVIO)
            Dim mDINOR As Double = mFALTA + mFAACU

            'OBTENEMOS EL TOTAL DE DIAS DEL MES
            Dim lDPER As Integer : lDPER = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))

            '/*TOPE DEL CONCEPTO*/
            Dim mSMF As Double = IIf(lTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The daily base is UMA_Diario when Aplica_Uma is "SI", otherwise SalarioMinimoDf. For
            ' example, 100 × 30.4 gives 3040 per month.
            Dim mTOPE As Double = mSMF * 30.4

            'modificacion 26/09/2011

            mTOPE = (mTOPE / 30) * (mCON("DNOM").Total + mCON("DVAC").Total + mCON("SEPD").Total + mCON("DPEND").Total + mCON("DIASO").Total)
            ' The monthly cap is prorated over 30 days by the period's paid days. For example,
            ' 3040 / 30 × 15 = 1520. The amount starts at 0, so an uncaptured entry outside a
            ' month start pays nothing.
            mPARAPA = 0

            If mCON("45").Capturado = True Then
                ' A captured Cap1 is used as is, but still goes through the cap below.
                mPARAPA = mCON("45").Cap1

            Else
                'VALIDAMOS LA FECHA DE INICIACION DE FACTOR

                If lPERIODO.IsMesInicio Then
                    'UTILIZAMOS LOS FACTORES DE INCIACION PARA CUESTION DE REPARTO DE CREDITO EN CASO DE TRANSFERENCIA
                    Dim FACTOR As Double = IIf(lTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                    ' In the month-start period, the amount is a month of daily wage times the
                    ' factor. Category "C" uses ValesDespensaCp and others ValesDespensaSp.
                    mPARAPA = lTRABAJADOR.SueldoDiario * 30 * FACTOR ' Esto no es correcto para nomina Semanal y quincenal

                End If

            End If

            '/*TOPE DEL CONCEPTO*/
            If mPARAPA > mTOPE Then
                ' After this clamp the amount never exceeds the cap.
                mPARAPA = mTOPE
            End If

            mCON("45").Total = mPARAPA

            Dim MON As Double
            ' Because the amount is already clamped, MON always equals Total here.
            MON = IIf(mCON("45").Total <= mTOPE, mCON("45").Total, mTOPE)

            mCON("49").Total = MON
            mCON("49").Exento = MON
            ' Concept 49 carries the exempt part and Total of 45. Since it equals 45's Total,
            ' Gravado of 45 comes out 0.
            mCON("45").Gravado = mCON("45").Total - mCON("49").Exento

        Catch ex As Exception
            ' The message includes the worker key to show which record failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'TIPO06
    Public Function p_45A_ValesDespensaFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Returns Nothing; concept 45A is written only in a month-start period when captured.
        Try

            'PREPARACION DE VARIABLES
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc


            mCON = mCONCEPTOS
            lPERIODO = mPERIODO
            lTRABAJADOR = mTRABAJADOR

            '/*TOPE DEL CONCEPTO*/
            Dim mSMF As Double = IIf(lTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The cap uses the same UMA-or-minimum-wage base, 30.4-day month and prorating as the
            ' previous method.
            Dim lTOPE As Double = mSMF * 30.4

            lTOPE = (lTOPE / 30) * (mCON("DNOM").Total + mCON("DVAC").Total + mCON("SEPD").Total + mCON("DPEND").Total + mCON("DIASO").Total)

            ' Outside that case, no field of 45A or EX45A is written, so prior values remain.
            If mCON("45A").Capturado = True And lPERIODO.IsMesInicio = True Then
                mCON("45A").Total = mCON("45A").Cap1
                ' The part up to the prorated cap is exempt and the rest is taxed. For example,
                ' 2000 against a cap of 1520 gives Exento 1520 and Gravado 480.
                If mCON("45A").Total > lTOPE Then
                    mCON("45A").Exento = lTOPE
                    mCON("45A").Gravado = mCON("45A").Total - mCON("45A").Exento
                Else
                    mCON("45A").Exento = mCON("45A").Total
                    mCON("45A").Gravado = mCON("45A").Total - mCON("45A").Exento
                End If
                ' EX45A mirrors the exempt part so it can be totaled elsewhere.
                mCON("EX45A").Total = mCON("45A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45A_ValesDespensaFijos : " & ex.Message)
        End Try
    End Function
#End Region
End Class
