' Computes one worker's amounts for one period for several concepts: premiums, a fund
' contribution, fund interest, fund returns and settlements, and vouchers. Every function reads
' and writes entries of the shared mCONCEPTOS collection, which is keyed by concept code, and sets
' Total, Exento and Gravado on the entries it owns. Many functions also add the taxable share into
' the running accumulators PGR1 or PSGR with +=, so each should run only once per calculation.
' Several results depend on call order: p_41B_ASISTENCIA_PERFECTA_ reads 40B.Cap1,
' p_41C_PREMIO_ASISTENCIA_CC_ writes 40B, and p_44Z_LIQFAEMPTRAB_ consumes 44, 44A and 28. Any
' exception is shown in a MessageBox and swallowed, so writes made before the failure stay in
' place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 41A is Capturado, the entered Cap1 amount replaces Total; otherwise the Total already
    ''' on the entry is kept. The whole Total is then taxable because Exento is forced to 0. Unlike
    ''' 41B to 41E, this premium is not added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then .Item("41A").Total = .Item("41A").Cap1

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' A Capturado entry takes Cap1 directly. If it is not Capturado and the company
                ' and branch keys do not both match, Total keeps whatever value it already holds.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    ' For this one company and branch pair, the amount is copied from 40B.Cap1
                    ' rather than from 40B.Total. This means it reads the entered value and not
                    ' the value that p_41C_PREMIO_ASISTENCIA_CC_ writes into 40B.Total.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If


                End If

                ' PGR1 is a running sum shared with 41C, 41D, 41E and 43. Because the add uses +=,
                ' calling this function twice in one calculation counts the premium twice.
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 41C and mirrors the same amount into 40B, so both concepts carry equal, fully
    ''' taxable totals. When nothing is entered and the worker does not meet the company, category,
    ''' type and department condition, 41C keeps its existing Total and 40B is not touched.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41C").Capturado Then

                    ' Here Cap1 is a multiplier on the daily salary, not an amount. For example,
                    ' Cap1 = 2 with SueldoDiario = 300 gives a Total of 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                Else
                    ' TipoTrabajador and the department keys are trimmed before comparison, but
                    ' CategoriaFactor is compared untrimmed. A padded "S " therefore does not
                    ' match.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                       (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        Dim mINCAPACIDAD As Double
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' The award is one daily salary, and it is cancelled if DAUS differs from
                        ' DIASO or if DIASR is nonzero. For example, SueldoDiario 300 with DAUS 2,
                        ' DIASO 2 and DIASR 0 keeps 300, while DAUS 3 with DIASO 2 gives 0.
                        mINCAPACIDAD = .Item("DAUS").Total - .Item("DIASO").Total
                        If Not mINCAPACIDAD = 0 Or Not .Item("DIASR").Total = 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                    End If

                End If
                ' This line runs for both the entered and the computed case, so PGR1 always
                ' receives the final 41C Total, including a Total left over from earlier.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 41D is Capturado, Cap1 becomes Total. The full Total is added to PGR1 and treated as
    ''' taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This follows the same pattern as 41D for concept 41E: an entered Cap1 overrides Total, the
    ''' amount is added to PGR1, and the whole Total is taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes contribution 42 from paid days, the daily salary and a percentage, or takes an
    ''' entered amount. It caps the result and splits it into an exempt part, which goes to EX42,
    ''' and a taxable remainder, which is added to PSGR. When MOD_CALCULO is "F" and the entry is
    ''' not flagged IsFiniquito, everything is forced to 0. For TipoNomina 6, the stored amounts are
    ''' cleared after PSGR has already been updated.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Try

            Dim FONDO_AHORRO, FONDO_AHORRO_LIMITE As Double
            Dim DIAS_DEL_MES As Integer
            Dim DIAS_A_PAGAR_NOR As Double = 0
            Dim DIAS_A_PAGAR_AUS As Double = 0
            Dim LIMITEFAHORRO As Double
            Dim PORCENTAJE As Double

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Two different bases are chosen. UMA_DIARIO_TOPE, selected by AplicaUma =
                        ' "SI", sizes the per-day cap FONDO_AHORRO_LIMITE. UMA_DIARIO_APLICAR,
                        ' selected by the Boolean Exento_UMA, sizes the exempt limit
                        ' LIMITEFAHORRO.
                        Dim UMA_DIARIO_TOPE As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim UMA_DIARIO_APLICAR As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim PRIMA_VACACIONAL_FINIQ As Double 'agregado 12-oct-2020 para MTY_518
                        Dim SUELDO_NORMAL As Double

                        ' DVAC days count toward both the cap and the paid days, except in mode
                        ' "F", where they are dropped.
                        PRIMA_VACACIONAL_FINIQ = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            PRIMA_VACACIONAL_FINIQ = 0  '18-mar-09 plantillas ordinaria para finiquitos
                        End If




                        ' This builds a 30-day amount and then prorates it per day over the days
                        ' counted on the next line. For example, with a base of 100:
                        ' 100*30*10*0.13 = 3900, then 3900/30 = 130 per day, and 15 counted days
                        ' give a cap of 1950.
                        FONDO_AHORRO_LIMITE = UMA_DIARIO_TOPE * 30 * 10 * 0.13 ' UMA_Diario * 30 * 10 * 0.13%

                        FONDO_AHORRO_LIMITE = (FONDO_AHORRO_LIMITE / 30) * (.Item("DNOM").Total + PRIMA_VACACIONAL_FINIQ + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)


                        ' The exempt limit is the same 30-day amount less what EX42 has already
                        ' exempted in the month, floored at 0. For example, 3900 minus 1000
                        ' already exempted leaves 2900.
                        LIMITEFAHORRO = UMA_DIARIO_APLICAR * 30 * 10 * 0.13 ' UMA_Diario * 30 * 10 * 0.13%

                        LIMITEFAHORRO = (LIMITEFAHORRO - mANUALES.Item("EX42").AcumuladoMensual)

                        LIMITEFAHORRO = IIf(LIMITEFAHORRO <= 0, 0, LIMITEFAHORRO)

                        DIAS_DEL_MES = mPERIODO.Dias

                        ' In the entered case, a zero Cap1 yields 0 rather than falling back to
                        ' Cap2 or Cap3.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If Not mCONCEPTOS.Item("42").Cap1 = 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                FONDO_AHORRO = mCONCEPTOS.Item("42").Total
                            Else
                                FONDO_AHORRO = 0
                                mCONCEPTOS.Item("42").Total = FONDO_AHORRO
                            End If

                            ' Clearing Capturado and Cap1 through Cap3 changes the entry itself,
                            ' so a later call on the same entry goes to the computed branch.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then  'si esque saco el calculo en finiquitos
                                FONDO_AHORRO = 0
                                mCONCEPTOS.Item("42").Cap1 = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Cap2 = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Cap3 = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Total = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The entered amount is made fully exempt here, with neither
                            ' FONDO_AHORRO_LIMITE nor LIMITEFAHORRO applied.
                            .Item("42").Exento = FONDO_AHORRO
                        Else

                            ' InStr returns a nonzero position on a match, which converts to True.
                            ' Because the key is wrapped in commas, the parameter list needs
                            ' commas around every entry, including the first and last. An early
                            ' exit leaves 42, EX42 and PSGR exactly as they were before the call.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                            SUELDO_NORMAL = .Item("DVIG").Total + PRIMA_VACACIONAL_FINIQ + .Item("SEPD").Total + .Item("DPEND").Total

                            ' The day base is DVIG plus DVAC (when counted), DIASC, DPEND and
                            ' SEPD, less the net absences DAUS minus DIASO, floored at 0. For
                            ' example, 15 + 0 + 0 + 0 + 0 − (2 − 0) = 13 days.
                            DIAS_A_PAGAR_NOR = PRIMA_VACACIONAL_FINIQ + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                            DIAS_A_PAGAR_AUS = .Item("DAUS").Total - .Item("DIASO").Total

                            SUELDO_NORMAL = .Item("DVIG").Total + DIAS_A_PAGAR_NOR - DIAS_A_PAGAR_AUS

                            If SUELDO_NORMAL <= 0 Then SUELDO_NORMAL = 0

                            ' Only the first letter of the trimmed TipoTrabajador is checked: "S"
                            ' selects FondoAhorroSp and any other letter selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                PORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, SueldoDiario 500 × 15 days × 0.1 gives 750. Cap1 then
                            ' stores the day count, not the amount.
                            FONDO_AHORRO = mTRABAJADOR.SueldoDiario * SUELDO_NORMAL * PORCENTAJE

                            mCONCEPTOS.Item("42").Cap1 = SUELDO_NORMAL
                            mCONCEPTOS.Item("42").Total = FONDO_AHORRO

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then  'si esque saco el calculo en finiquitos
                                FONDO_AHORRO = 0
                                mCONCEPTOS.Item("42").Cap1 = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Cap2 = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Cap3 = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Total = FONDO_AHORRO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The per-day cap is applied after Total was set, and it takes effect
                            ' because Total is reassigned from FONDO_AHORRO after this block. In
                            ' the 750 example, the cap of 1950 leaves 750. Exento is then the
                            ' smaller of FONDO_AHORRO and LIMITEFAHORRO, so 750 against a limit of
                            ' 2900 is fully exempt.
                            If FONDO_AHORRO > FONDO_AHORRO_LIMITE Then FONDO_AHORRO = FONDO_AHORRO_LIMITE
                            If FONDO_AHORRO > LIMITEFAHORRO Then
                                mCONCEPTOS.Item("42").Exento = LIMITEFAHORRO
                            Else
                                mCONCEPTOS.Item("42").Exento = FONDO_AHORRO
                            End If


                        End If

                        '3-feb-09 plantillas ordinaria para finiquitos
                        mCONCEPTOS.Item("42").Total = FONDO_AHORRO


                        ' EX42 mirrors the exempt part, so the taxable part added to PSGR equals
                        ' Total minus Exento. In the example, 750 − 750 adds 0 to PSGR.
                        mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento

                        .Item("PSGR").Total += mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total

                        ' This runs after PSGR was incremented, so the taxable share stays in PSGR
                        ' even though 42 and EX42 are cleared.
                        If mPERIODO.TipoNomina = 6 Then '9-ago-10: AGRUPAR EL FONDO DE AHORRO 'SE ENVIA EN LOS OTROS'
                            mCONCEPTOS.Item("42").Total = 0
                            mCONCEPTOS.Item("EX42").Total = 0
                            mCONCEPTOS.Item("42").Exento = 0
                            mCONCEPTOS.Item("42").Gravado = 0

                        End If

                        ' For company "001", the worker's row in gdtDATOsEXTRAS decides whether
                        ' the 42 amount is deducted from concept 13. Single quotes in the key are
                        ' doubled to keep the DataTable.Select filter well formed. A missing row
                        ' or a DBNull COMP_EJECUTIVA counts as False.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                            Dim dtDatosEX() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                            Dim PagarEJECUTIVA As Boolean = False

                            If dtDatosEX.Length > 0 Then
                                PagarEJECUTIVA = IIf(IsDBNull(dtDatosEX(0).Item("COMP_EJECUTIVA")) = False, dtDatosEX(0).Item("COMP_EJECUTIVA"), False)
                            End If


                            If PagarEJECUTIVA Then
                                ' Only a positive 13 Total is reduced, and 13 becomes fully
                                ' taxable. After the TipoNomina 6 clearing, the amount subtracted
                                ' is 0.
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= mCONCEPTOS.Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' An entered amount takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all three are
    ''' zero. Without an entered amount, Total is left unchanged.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                ' Exento and Gravado are set to 0 whatever Total is, so this interest never feeds
                ' the exempt or taxable splits.
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' This follows the same pattern as 41D for concept 43, taking an entered Cap1 and adding the
    ''' full Total to PGR1. p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so
    ''' whichever of the two runs later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS


                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 44 comes either from the first nonzero entered Cap, or from the balance stored under
    ''' key "54" in mSALDOS.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS.Item("44")

            With mCONCEPTO

                ' In the entered case, Exento, Gravado and EX44 are not touched, so any split
                ' already on the entry remains.
                If .Capturado Then

                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' A balance is used only when one exists for "54". If none exists and nothing
                    ' was entered, 44 keeps its previous Total.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo

                        '31-jul-09: CORRECCION DE CALCULO CON EXENTO ECONOMICO SALARIO MINIMO
                        .Exento = .Total
                        .Gravado = 0

                        ' EX44 is accumulated with +=, and p_44A_DevolucionFondoAhorroEmpresa adds
                        ' to it as well, so EX44 ends up holding the sum of both balances.
                        mCONCEPTOS.Item("EX44").Total += .Total

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This mirrors p_44_DevolucionFondoAhorroTrabajador for concept 44A, using the balance stored
    ''' under "54A". The balance is made fully exempt and is added to the same EX44 accumulator.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS.Item("44A")

            With mCONCEPTO

                If .Capturado Then

                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo

                        '31-jul-09: CORRECCION DE CALCULO CON EXENTO ECONOMICO SALARIO MINIMO
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS.Item("EX44").Total += .Total

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills concept 43 from the first nonzero entered Cap. Without an entry, it uses a formula
    ''' based on the yearly accumulation of 54 and the current 71.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Division binds tighter than subtraction, so only 71 is halved. For example,
                    ' 10000 − 2000/2 gives 9000. Exento and Gravado are not set here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as the worker settlement, but writes concept 43A. Both therefore
    ''' produce the same Total when neither is entered.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then zeroes those three, so it must run after they are
    ''' calculated. A second run without an entry would yield 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' There is no final Else here, so an entry whose Cap1, Cap2 and Cap3 are all zero
                ' keeps its previous 44Z Total.
                If .Item("44Z").Capturado Then
                    If Not .Item("44Z").Cap1 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf Not .Item("44Z").Cap2 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf Not .Item("44Z").Cap3 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else
                    ' For example, 5000 + 5000 + 300 gives 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are zeroed in both the entered and the computed case, so an entered
                ' 44Z also discards the calculated 44, 44A and 28.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes voucher concept 45 from counted days and CategoriaFactor, caps it, and splits it
    ''' into exempt and taxable parts. The exempt part is copied to 49 and EX49, and the taxable
    ''' remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO

                With mTRABAJADOR

                    With mCONCEPTOS


                        Dim VALES, VALES_LIM, VALES_UNIDAD As Double
                        Dim DIASDS As Double
                        Dim DIASACUMULADOS As Double

                        ' The day count is DVIG plus DVAC, SEPD and DPEND, less the net absences
                        ' DAUS minus DIASO.
                        DIASDS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        DIASDS = DIASDS - (.Item("DAUS").Total - .Item("DIASO").Total)

                        ' A worker whose FechaIngreso falls inside the period instead counts
                        ' inclusive days from hire to period end. For example, a hire on the 10th
                        ' with the period ending on the 15th gives 6 days.
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            DIASDS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If

                        DIASACUMULADOS = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                        DIASACUMULADOS = DIASACUMULADOS - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)

                        Dim DIASDSV As Double = DIASDS + DIASACUMULADOS

                        '100% de valor de un salario minimo
                        Dim salarioMIN As Double
                        Dim DIASDELMES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        salarioMIN = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim SALARIO_AUXILIAR As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                        ' VALES_UNIDAD caps only the computed amount. For example, a base of 100
                        ' with DPEND 0 gives 1500.
                        VALES_UNIDAD = salarioMIN * (15 + .Item("DPEND").Total)

                        ' The exempt limit is 30 days of the chosen base, less what EX49 has
                        ' already exempted in the month, floored at 0. For example, 3000 − 2500
                        ' leaves 500.
                        VALES_LIM = SALARIO_AUXILIAR * 30

                        VALES_LIM = VALES_LIM - mANUALES.Item("EX49").AcumuladoMensual

                        VALES_LIM = IIf(VALES_LIM <= 0, 0, VALES_LIM)

                        VALES = 0


                        Dim VALES_EXENTO As Double
                        Dim PORCENTAJE_VALES As Double

                        ' An entered amount is taken from Cap1 only, and it is not limited by
                        ' VALES_UNIDAD.
                        If .Item("45").Capturado Then

                            If Not .Item("45").Cap1 = 0 Then
                                VALES = .Item("45").Cap1
                            Else
                                VALES = 0
                            End If

                            If VALES > VALES_LIM Then
                                VALES_EXENTO = VALES_LIM
                            Else
                                VALES_EXENTO = VALES
                            End If

                        Else

                            ' For category "C", the amount is a percentage of daily salary times
                            ' days. For example, 400 × 15 × 0.1 gives 600, which stays under the
                            ' 1500 cap.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                PORCENTAJE_VALES = gPARAMS02.ValesDespensaCp
                                VALES = (mTRABAJADOR.SueldoDiario * DIASDS) * PORCENTAJE_VALES
                            End If

                            ' For category "S", ValesDespensaSc is prorated over 30 days. Any
                            ' other category leaves VALES at 0.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                PORCENTAJE_VALES = gPARAMS02.ValesDespensaSc
                                VALES = (PORCENTAJE_VALES / 30) * DIASDS
                            End If

                            If VALES > VALES_UNIDAD Then VALES = VALES_UNIDAD

                            ' In the example, 600 exceeds the limit of 500, so 500 is exempt.
                            If VALES > VALES_LIM Then
                                VALES_EXENTO = VALES_LIM
                            Else
                                VALES_EXENTO = VALES
                            End If

                        End If

                        ' Nothing is written when VALES is 0, so 45, 49 and EX49 keep their
                        ' previous values. Continuing the example, PSGR increases by 600 − 500 =
                        ' 100.
                        If VALES > 0 Then
                            .Item("45").Total = VALES
                            .Item("45").Exento = VALES_EXENTO
                            .Item("49").Total = VALES_EXENTO
                            .Item("EX49").Total = VALES_EXENTO

                            .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento

                        End If

                    End With

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
