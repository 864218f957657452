' Computes a group of payroll perception concepts for one worker and period: attendance and
' productivity bonuses, savings fund contributions with their exempt portion, fund interest, fuel
' vouchers, and fund refunds and settlements. Each function reads and writes entries of the shared
' concept collection by key, setting Total and usually Exento and Gravado, and several add into
' accumulators such as PGR1 and PSGR with +=. Results go back through the concepts; the functions
' set no return value. Some functions read totals that others produce, so call order matters:
' p_44Z_LIQFAEMPTRAB_ consumes and then clears what the 44 and 44A functions write. Any exception
' is shown in a message box naming the function, and whatever was written before the failure stays
' in the concepts.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured Cap2 takes priority over Cap1; an uncaptured 41A keeps its existing Total, and
    ''' the bonuses below are added on top of it either way.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0.0# Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                With mTRABAJADOR
                    ' Bonuses apply only to company 012 and only in a period that closes the
                    ' month.
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                        ' Mid is 1-based, so this compares characters 5 to 7 of the trimmed
                        ' position key. For example "ABCD605X" yields "605" and adds 100. The
                        ' three code sets do not overlap, so at most one bonus is added per call.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or Mid(.ClavePuesto.Trim, 5, 3) = "616" _
                            Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If
                    End If
                End With

                ' 53E mirrors the final 41A amount, bonus included. PGR1 is accumulated, so
                ' calling this twice adds 41A to PGR1 twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' The whole amount is treated as taxable: Exento is forced to 0, so Gravado equals
                ' Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & EX.Message)
        End Try
    End Function
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Uncaptured and outside company 005 / branch 005, Total keeps whatever value it
                ' already had.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            ' This reads the captured Cap1 of 40B, not its computed Total.
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a count of days that is multiplied by the daily wage. For example,
    ''' Cap1 = 2 and SueldoDiario = 300 give 600. In both paths 40B receives the same amount as
    ''' fully taxable.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDIFERENCIA As Double
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    With mTRABAJADOR
                        ' The automatic bonus applies only to company 002 with category factor S,
                        ' worker type SNA or SPA, and department 304 or 1022.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" _
                            And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") _
                            And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = mTRABAJADOR.SueldoDiario
                            ' One day's wage is kept only when DAUS equals DIASO and DIASR is
                            ' zero. For example, DAUS 7 and DIASO 7 keep the wage, while DAUS 7
                            ' and DIASO 6 give a difference of 1 and zero the bonus.
                            mDIFERENCIA = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            If mDIFERENCIA <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If

                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End With
                End If

                ' This adds to PGR1 even when the eligibility test failed, using whatever Total
                ' 41C already held.
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & EX.Message)
        End Try
    End Function
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                ' A captured amount replaces Total; otherwise the prior Total is added to PGR1 as
                ' fully taxable.
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & EX.Message)
        End Try
    End Function
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                ' This follows the same pattern as 41D: a captured Cap1 replaces Total, the amount
                ' is added to PGR1, and it is entirely taxable.
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' MOD_CALCULO "F" marks a settlement run. A captured amount is used as is and is fully exempt.
    ''' Otherwise the contribution is derived from paid days, capped by a daily limit, and split
    ''' into an exempt part limited by the remaining monthly exemption.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mTOTAL_PERCEPCIONES As Double = 0
        Dim mBASE_DIAS_FALTANTES As Double = 0
        Dim mBASE_DIAS_COBRADOS As Double = 0
        Dim mSUBSIDIO_PAGADO As Double = 0
        Dim mTOTAL_INCAPACIDAD As Double = 0
        Dim mDIAS_FALTANTES As Double = 0
        Dim mTIEMPO_EXTRA As Double = 0
        Dim KDIAS_PAGO As Integer = 0
        Dim KTIPO_FONDO As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            '********** PERCEPCIONES GRAVADAS PARA FONDO DE AHORRO
                            Dim mTOTAL_PERCEPCIONES_TOPE As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Exento_UMA is used directly as the IIf condition, choosing UMA or
                            ' the minimum wage for the exemption limit.
                            Dim mTOTAL_INCAPACIDAD_TOPE As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            mTIEMPO_EXTRA = .Item("DVAC").Total

                            ' In a settlement run the DVAC days are left out of both the cap and
                            ' the paid-days count.
                            If MOD_CALCULO = "F" Then mTIEMPO_EXTRA = 0

                            '********** TOPE GRAVADO
                            mTOTAL_PERCEPCIONES = mTOTAL_PERCEPCIONES_TOPE * 30 * 10 * 0.13
                            ' The daily base times 30 times 10 times 0.13 gives a monthly cap,
                            ' which is then prorated by days. With a base of 100, the cap is 3900
                            ' a month, or 130 a day, so 7 counted days give 910.
                            mTOTAL_PERCEPCIONES = (mTOTAL_PERCEPCIONES / 30) * (.Item("DNOM").Total + mTIEMPO_EXTRA + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                            '********** TOPE INCAPACIDAD
                            mTOTAL_INCAPACIDAD = mTOTAL_INCAPACIDAD_TOPE * 30 * 10 * 0.13

                            ' The monthly exemption limit is reduced by what EX42 has already
                            ' accumulated this month and floored at zero. With 3900 minus 3000
                            ' accumulated, only 900 can still be exempt.
                            mTOTAL_INCAPACIDAD -= mANUALES.Item("EX42").AcumuladoMensual
                            mTOTAL_INCAPACIDAD = IIf(mTOTAL_INCAPACIDAD <= 0.0, 0, mTOTAL_INCAPACIDAD)

                            KDIAS_PAGO = mPERIODO.Dias

                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0.0# Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    ' Inside the innermost With, .Item refers to mCONCEPTOS, so
                                    ' this line and the one above set the same concept.
                                    .Item("42").Total = mCONCEPTOS.Item("42").Total
                                Else
                                    .Item("42").Total = 0
                                    mCONCEPTOS.Item("42").Total = .Item("42").Total

                                End If
                                ' In a settlement, a concept not flagged IsFiniquito is zeroed,
                                ' its captures are cleared and Capturado is set to False, so it is
                                ' not carried as captured afterwards.
                                If (MOD_CALCULO = "F") And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                    .Item("42").Total = 0
                                    mCONCEPTOS.Item("42").Cap1 = .Item("42").Total
                                    mCONCEPTOS.Item("42").Cap2 = .Item("42").Total
                                    mCONCEPTOS.Item("42").Cap3 = .Item("42").Total
                                    mCONCEPTOS.Item("42").Total = .Item("42").Total
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' A captured amount is exempt in full; neither the 13% cap nor the
                                ' monthly limit is applied on this path.
                                .Item("42").Exento = mCONCEPTOS.Item("42").Total

                            Else
                                ' The lists are matched as ",key,", so a key only matches when the
                                ' parameter string has commas around each entry; "304" does not
                                ' match ",1304,". Leaving here skips EX42, PSGR and the company
                                ' 001 adjustment below.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                '********** SUBSIDIO PAGADO POR EL PATRÓN
                                mSUBSIDIO_PAGADO = .Item("DVIG").Total + mTIEMPO_EXTRA + .Item("SEPD").Total + .Item("DPEND").Total
                                '********** TIEMPO DE AUSENCIA  Permisos Ventas 'DPERS', Incapacidades ventas 'DVAC' y otros pagos al trabajador que no es ausencia real  dias de incapacidad 'DIASI' 
                                mBASE_DIAS_COBRADOS = mTIEMPO_EXTRA + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                '********** DIAS DE AUSENCIA REALES DESCONTABLES
                                mBASE_DIAS_FALTANTES = .Item("DAUS").Total - .Item("DIASO").Total
                                '********** SUBSIDIO POR LOS DIAS QUE TUVIERON FALTAS EL TRABAJADOR
                                mSUBSIDIO_PAGADO = (.Item("DVIG").Total + mBASE_DIAS_COBRADOS) - mBASE_DIAS_FALTANTES
                                ' Paid days are DVIG plus DVAC, DIASC, DPEND and SEPD, minus the
                                ' real absences DAUS less DIASO, and never below zero. For
                                ' example, DVIG 7 with DAUS 1 and DIASO 0 gives 6.
                                If mSUBSIDIO_PAGADO <= 0 Then mSUBSIDIO_PAGADO = 0

                                ' Worker types starting with S take the FondoAhorroSp rate; every
                                ' other type takes FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    KTIPO_FONDO = gPARAMS02.FondoAhorroSp
                                Else
                                    KTIPO_FONDO = gPARAMS02.FondoAhorroCp
                                End If

                                '********** TOTAL SEMANAL DE FONDO DE AHORRO
                                .Item("42").Total = mTRABAJADOR.SueldoDiario * mSUBSIDIO_PAGADO * KTIPO_FONDO
                                ' Cap1 keeps the paid days used, not money. For example, a wage of
                                ' 200 times 6 days at a rate of 0.1 gives a Total of 120.
                                mCONCEPTOS.Item("42").Cap1 = mSUBSIDIO_PAGADO
                                mCONCEPTOS.Item("42").Total = .Item("42").Total

                                If (MOD_CALCULO = "F") And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                    .Item("42").Total = 0
                                    mCONCEPTOS.Item("42").Cap1 = .Item("42").Total
                                    mCONCEPTOS.Item("42").Cap2 = .Item("42").Total
                                    mCONCEPTOS.Item("42").Cap3 = .Item("42").Total
                                    mCONCEPTOS.Item("42").Total = .Item("42").Total
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If


                                '********** EXENTO
                                '********** CALCULO DE EXENTO DE 13%
                                If .Item("42").Total > mTOTAL_PERCEPCIONES Then .Item("42").Total = mTOTAL_PERCEPCIONES
                                '********** CALCULO DE EXENTO DE 40% (Incapacidad)
                                If .Item("42").Total > mTOTAL_INCAPACIDAD Then
                                    ' The exempt part is the lesser of the Total and the remaining
                                    ' monthly exemption, so any excess above that limit is what
                                    ' PSGR picks up.
                                    .Item("42").Exento = mTOTAL_INCAPACIDAD
                                Else
                                    .Item("42").Exento = .Item("42").Total
                                End If
                            End If

                            '********** LLENANDO PERCEPCIONES
                            .Item("42").Total = .Item("42").Total
                            ' EX42 mirrors the exempt part so it can be accumulated into EX42's
                            ' monthly figure, which the exemption limit above reads.
                            .Item("EX42").Total = .Item("42").Exento


                            ' Only the taxable remainder, Total minus exempt, is added to PSGR.
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                            'Eliminamos la prima vacacional y el fondo de ahorros del cálculo del aguinaldo
                            If mPERIODO.TipoNomina = 6 Then
                                .Item("42").Total = 0
                                .Item("EX42").Total = 0
                                .Item("42").Exento = 0
                                .Item("42").Gravado = 0
                            End If


                        End With
                    End With

                    If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays valid.
                        Dim mDATOS As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                        Dim mCOMPETENCIA_EJECUTIVA As Boolean = False
                        ' A DBNull COMP_EJECUTIVA, or no matching row, counts as False.
                        If mDATOS.Length > 0 Then mCOMPETENCIA_EJECUTIVA = IIf(Not IsDBNull(mDATOS(0).Item("COMP_EJECUTIVA")), mDATOS(0).Item("COMP_EJECUTIVA"), False)
                        If mCOMPETENCIA_EJECUTIVA = True Then
                            If mCONCEPTOS.Item("13").Total > 0 Then
                                ' Concept 13 is reduced by the fund amount and recomputed as fully
                                ' taxable. It is only adjusted when positive, and it can drop
                                ' below zero if 42 exceeds it.
                                mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                                mCONCEPTOS.Item("13").Exento = 0
                                mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERCEPCIONES As CLS_CONCEPTO
            With mCONCEPTOS
                PERCEPCIONES = .Item("42A")

                ' The first nonzero of Cap1, Cap2 and Cap3 wins, and all zero gives 0; an
                ' uncaptured 42A keeps its existing Total.
                If PERCEPCIONES.Capturado Then
                    If PERCEPCIONES.Cap1 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap1
                    ElseIf PERCEPCIONES.Cap2 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap2
                    ElseIf PERCEPCIONES.Cap3 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap3
                    Else
                        PERCEPCIONES.Total = 0
                    End If
                End If
                ' Both Exento and Gravado are zero, and nothing is added to PGR1, so the amount is
                ' carried without a tax split.
                PERCEPCIONES.Exento = 0
                PERCEPCIONES.Gravado = 0

            End With
        Catch EX As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & EX.Message)
        End Try
    End Function

    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' An uncaptured 43 keeps its prior Total. The same concept key 43 is also written
                ' by p_43_LiquidacionFondoAhorroTrabajador.
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & EX.Message)
        End Try
    End Function
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERCEPCIONES As CLS_CONCEPTO
            With mANUALES
                PERCEPCIONES = mCONCEPTOS.Item("44")
                If PERCEPCIONES.Capturado Then
                    If PERCEPCIONES.Cap1 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap1
                    ElseIf PERCEPCIONES.Cap2 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap2
                    ElseIf PERCEPCIONES.Cap3 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap3
                    Else
                        PERCEPCIONES.Total = 0
                    End If
                Else
                    ' Without a capture, the refund equals the balance of 54 when that balance
                    ' exists; otherwise Total keeps its prior value.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        PERCEPCIONES.Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                ' The whole refund is exempt, and EX44 mirrors it. p_44Z_LIQFAEMPTRAB_ later reads
                ' and zeroes 44's Total.
                mCONCEPTOS.Item("EX44").Total = PERCEPCIONES.Total
                PERCEPCIONES.Exento = PERCEPCIONES.Total
                PERCEPCIONES.Gravado = 0

            End With
        Catch EX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERCEPCIONES As CLS_CONCEPTO
            With mANUALES
                PERCEPCIONES = mCONCEPTOS.Item("44A")
                If PERCEPCIONES.Capturado Then
                    If PERCEPCIONES.Cap1 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap1
                    ElseIf PERCEPCIONES.Cap2 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap2
                    ElseIf PERCEPCIONES.Cap3 <> 0 Then
                        PERCEPCIONES.Total = PERCEPCIONES.Cap3
                    Else
                        PERCEPCIONES.Total = 0
                    End If
                Else
                    ' This mirrors the worker refund, using balance 54A and the mirror concept
                    ' EX44A, and is likewise fully exempt.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        PERCEPCIONES.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                mCONCEPTOS.Item("EX44A").Total = PERCEPCIONES.Total
                PERCEPCIONES.Exento = PERCEPCIONES.Total
                PERCEPCIONES.Gravado = 0

            End With
        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DEDUCCIONES As CLS_CONCEPTO
            DEDUCCIONES = mCONCEPTOS.Item("43")

            If DEDUCCIONES.Capturado Then
                If DEDUCCIONES.Cap1 <> 0 Then
                    DEDUCCIONES.Total = DEDUCCIONES.Cap1
                ElseIf DEDUCCIONES.Cap2 <> 0 Then
                    DEDUCCIONES.Total = DEDUCCIONES.Cap2
                ElseIf DEDUCCIONES.Cap3 <> 0 Then
                    DEDUCCIONES.Total = DEDUCCIONES.Cap3
                Else
                    DEDUCCIONES.Total = 0
                End If
            Else
                ' The settlement is the yearly accumulation of 54 minus half of the current 71
                ' Total. For example, 5000 minus 800 / 2 gives 4600. This function sets neither
                ' Exento nor Gravado.
                DEDUCCIONES.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch EX As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DEDUCCIONES As CLS_CONCEPTO
            DEDUCCIONES = mCONCEPTOS.Item("43A")

            ' The captured priority runs from Cap1 through Cap3, as in the worker settlement; this
            ' function also leaves Exento and Gravado untouched.
            If DEDUCCIONES.Capturado Then
                If DEDUCCIONES.Cap1 <> 0 Then
                    DEDUCCIONES.Total = DEDUCCIONES.Cap1
                ElseIf DEDUCCIONES.Cap2 <> 0 Then
                    DEDUCCIONES.Total = DEDUCCIONES.Cap2
                ElseIf DEDUCCIONES.Cap3 <> 0 Then
                    DEDUCCIONES.Total = DEDUCCIONES.Cap3
                Else
                    DEDUCCIONES.Total = 0
                End If
            Else
                ' This uses the same formula as the worker settlement, with the company concept
                ' 54A in place of 54 and the same concept 71.
                DEDUCCIONES.Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch EX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function

    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Unlike the other capture chains, when all three captures are zero Total is left
                ' unchanged rather than set to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0.0# Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0.0# Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0.0# Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else
                    ' The combined amount is the sum of the worker refund, the company refund and
                    ' concept 28. For example, 3000 plus 3000 plus 200 gives 6200. This path needs
                    ' 44 and 44A to have been computed first.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source totals are cleared so the amount is carried only in 44Z. This happens
                ' on the captured path too, which discards them. EX44 and EX44A keep their values.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch EX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)
        End Try
    End Function

End Class
