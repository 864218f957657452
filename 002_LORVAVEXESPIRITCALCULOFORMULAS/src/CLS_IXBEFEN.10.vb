' Works out one worker's payroll deductions and absence-day counts for one period. Each method
' reads and writes the Total, and sometimes Cap1, of keyed entries in the shared concepts
' collection. In most methods a captured entry (Capturado with Cap1) overrides any rule. Otherwise
' a rule fills the total from the worker, the period, the gPARAMS02 parameters or the global data
' tables. Several methods read totals set by other concepts (58 reads 01, 02, 20, 02A–02K and
' 46A–46D; 59 reads 39 and 59A; 66 reads 56; AJUS and REDO rewrite TOTA or CHEQ and add to DEDU),
' so those concepts must be computed first. Each method catches its own exceptions and shows them
' in a message box, leaving whatever it had already written.
Imports CLASES_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CONECCION
Imports lorvavex.esp.datos.concepto
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Union dues: a captured Cap1 wins, otherwise dues apply only to an S-category period and
    ''' worker with no 46A–46D amounts. They are a rate (CuotaSindPuesto) on the earnings concepts,
    ''' or a flat gPARAMS02 amount when the rate is zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mPeriodo1 = mPERIODO
                Dim mTrabajador1 = mTRABAJADOR

                Dim iMonto As Double

                ' Zeroing first means every path that sets nothing, such as a failed category
                ' test, leaves 0 rather than a total from an earlier run.
                .Item("58").Total = 0

                If .Item("58").Capturado = True Then

                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                Else


                    ' Mid takes the first character, so an empty Categoria yields "" and the dues
                    ' stay 0.
                    If Mid(mPeriodo1.Categoria, 1, 1) = "S" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Any non-zero amount among 46A–46D blocks the dues entirely, and the
                            ' total keeps the 0 set above.
                            If CDbl(.Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total) = 0 Then

                                If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                    ' Fourteen earnings concepts are summed: 01, 02, 20 and 02A
                                    ' through 02K.
                                    iMonto = CDbl(.Item("01").Total + .Item("02").Total + .Item("20").Total)
                                    iMonto = iMonto + CDbl(.Item("02A").Total + .Item("02B").Total + .Item("02C").Total)
                                    iMonto = iMonto + CDbl(.Item("02D").Total + .Item("02E").Total + .Item("02F").Total)
                                    iMonto = iMonto + CDbl(.Item("02G").Total + .Item("02H").Total + .Item("02I").Total)
                                    iMonto = iMonto + CDbl(.Item("02J").Total + .Item("02K").Total)
                                    ' The rate multiplies the summed earnings, e.g. earnings 5000
                                    ' with CuotaSindPuesto 0.01 give dues of 50.
                                    .Item("58").Total = (iMonto * CDbl(mTRABAJADOR.CuotaSindPuesto))
                                Else
                                    ' A zero rate means the flat gPARAMS02.CuotaSindicalMonto is
                                    ' charged instead of a percentage.
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                            End If
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union registration fee: a captured Cap1 wins, otherwise the flat
    ''' gPARAMS02.InscripcionSindical is charged. It applies only to S-category workers whose annual
    ''' PERC accumulation is still zero. There is no initial reset, so when neither case applies the
    ''' Total keeps its earlier value.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                If .Item("58A").Capturado = True Then

                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                Else

                    'Verificar si es categoria S 
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        ' Because the fee depends on the annual PERC accumulation being 0, it is
                        ' charged only while that accumulation is still zero.
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extraordinary dues come only from a captured Cap1; if nothing is captured the total stays at
    ''' the 0 set first.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mPeriodo1 = mPERIODO

                .Item("58B").Total = 0

                If .Item("58B").Capturado = True Then

                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If

                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Dining deduction: a captured Cap1 wins. Otherwise a fixed amount is charged when neither 39
    ''' nor 59A has a total and gPARAMS02.DescuentoComedor is on. The worker must also not be marked
    ''' "N" in the uso_comedor column of the extra-data table.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim iAuxiliar As Double
                Dim iAl09 As String
                Dim rows As DataRow()
                Dim zSalMin As Double
                Dim iMinimoProyeccion As Double
                Dim mTrabajador1 = mTRABAJADOR
                Dim mPeriodo1 = mPERIODO

                zSalMin = gPARAMS02.SalarioMinimoDf
                iMinimoProyeccion = zSalMin * 2 * 1.2

                .Item("59").Total = 0

                If .Item("59").Capturado = True Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If

                Else

                    ' The test is on the sum, so any combined non-zero amount of 39 and 59A means
                    ' no dining deduction.
                    If .Item("39").Total + .Item("59A").Total = 0 Then

                        ' Starting from "" means a worker with no extra-data row, or a DBNull
                        ' value, is treated as using the dining room, because "" is not "N".
                        iAl09 = ""
                        ' Apostrophes in the key are doubled so they stay inside the quoted
                        ' literal of the DataTable filter; only the first matching row is used.
                        rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTrabajador1.Clave.Trim.Replace("'", "''") & "'")
                        If rows.Length > 0 Then iAl09 = CStr(IIf(Not IsDBNull(rows(0).Item("uso_comedor")), rows(0).Item("uso_comedor"), ""))


                        ' Only the first character is compared after trimming and upper-casing, so
                        ' "no", "N" and "Nunca" all skip the deduction.
                        If gPARAMS02.DescuentoComedor = True And Mid(iAl09.Trim.ToUpper, 1, 1) <> "N" Then

                            ' Workers whose CategoriaFactor begins with "C" get 0.05; every other
                            ' category gets 0.01.
                            If Mid(mTrabajador1.CategoriaFactor, 1, 1) = "C" Then
                                .Item("59").Total = 0.05
                            Else
                                .Item("59").Total = 0.01
                            End If

                        End If

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This concept is set only from a captured Cap1; otherwise it stays at the 0 written first.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                .Item("60A").Total = 0

                If .Item("60A").Capturado = True Then

                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If

                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Salary advance: no captured check, the total is always the daily salary times Cap1 plus
    ''' Cap2, e.g. 300 × 2 + 100 = 700.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTrabajador1 = mTRABAJADOR
                .Item("61").Total = mTrabajador1.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The first non-zero of Cap1, Cap2, Cap3 becomes the total. If all three are zero
                ' the Total is not written and keeps its previous value.
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dry-cleaning discount is set only from a captured Cap1. There is no reset, so a non-captured
    ''' concept keeps its previous Total.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("65A").Capturado = True Then

                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If

                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as 61: Cap1 is a multiplier of the daily salary and Cap2 is added as a
    ''' fixed amount, e.g. 2 × 300 + 50 = 650.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The call-charge discount is copied straight from Cap1 whether or not it was captured.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The card-replacement charge is copied straight from Cap1.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing-loan insurance applies only when concept 56 has a total. A captured value takes the
    ''' first non-zero Cap. Otherwise the bimonthly policy amount is spread using the annual
    ''' bimester accumulation of 66.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                Dim mTrabajador1 = mTRABAJADOR
                Dim mPeriodo1 = mPERIODO
                Dim mAnual = mANUALES

                ' With no 56 amount the insurance is forced to 0 and nothing below runs, including
                ' the captured override.
                If .Item("56").Total = 0 Then
                    .Item("66").Total = 0

                    Exit Function
                End If

                If .Item("66").Capturado = True Then

                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1

                    ElseIf .Item("66").Cap2 <> 0 Then
                        .Item("66").Total = .Item("66").Cap2

                    ElseIf .Item("66").Cap3 <> 0 Then
                        .Item("66").Total = .Item("66").Cap3

                    Else
                        ' All three Caps are zero here, so this writes 0.
                        .Item("66").Total = .Item("66").Cap1
                    End If

                Else

                    ' Once the bimester accumulation reaches the policy amount, nothing more is
                    ' charged this period.
                    If mAnual.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPeriodo1.IsBimestreFin = True Then
                            ' At bimester end only the remainder is charged, e.g. policy 15 with
                            ' 10 already accumulated gives 5.
                            .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - mAnual.Item("66").AcumuladoBimestral)
                        ElseIf mPeriodo1.IsBimestreInicio = True Then
                            ' At bimester start the full policy amount is charged regardless of
                            ' the accumulation.
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mAnual.Item("66").AcumuladoBimestral
                        End If
                    Else
                        .Item("66").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The amount is taken directly from Cap1 with no captured check.
    ''' </summary>
    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The amount is taken directly from Cap1 with no captured check.
    ''' </summary>
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Consumption notes are copied from Cap1 as entered.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The total mirrors Cap1 exactly.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The voucher-card replacement charge is copied straight from Cap1.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The payroll-card replacement charge is copied straight from Cap1.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overdraft: Cap1 is refilled from CLS_CONCEPTO.GetSobreGiro using the worker key, the
    ''' period's current sequence and the period key. Any value already in Cap1 is replaced, and the
    ''' total mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTrabajador1 = mTRABAJADOR
                Dim mPeriodo1 = mPERIODO
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTrabajador1.Clave.Trim, mPeriodo1.SecuenciaActual, mPeriodo1.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cuts the net pay to a whole amount. Cash workers (TipoPago "EFECTIVO", trimmed, any case)
    ''' use TOTA; all others use CHEQ. The previous adjustment is added first, and the cut-off
    ''' fraction goes to AJUS and into DEDU so pay plus deductions still balance.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim tmpdouble As Integer

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Decimal.Truncate drops the fraction toward zero, e.g. TOTA 1234.56 plus
                    ' AJUSTE_anterior 0.30 gives 1234. A sum outside the Int32 range makes
                    ' Convert.ToInt32 throw, ending in the message box.
                    tmpdouble = Convert.ToInt32(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))

                    ' Continuing the example, AJUS becomes 1234.86 − 1234 = 0.86. For a negative
                    ' sum such as −5.4, truncation gives −5 and AJUS −0.4.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - tmpdouble
                    .Item("TOTA").Total = tmpdouble
                    .Item("DEDU").Total += .Item("AJUS").Total

                Else

                    ' The same truncation is applied to CHEQ for non-cash payment.
                    tmpdouble = Convert.ToInt32(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))

                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - tmpdouble
                    .Item("CHEQ").Total = tmpdouble
                    .Item("DEDU").Total += .Item("AJUS").Total


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounding for cash payment only: TOTA is rounded to a whole amount and the difference, kept
    ''' to two decimals, goes to REDO and is added to DEDU. Non-cash workers are left unchanged.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim tmpdouble As Double
                Dim tmpdouble2 As Double

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round without a mode uses round-half-to-even, so 1234.5 becomes 1234
                    ' while 1235.5 becomes 1236.
                    tmpdouble2 = Math.Round(.Item("TOTA").Total, 0)

                    ' The difference is negative when rounding up, e.g. 1234.60 − 1235 = −0.40, so
                    ' REDO and the DEDU adjustment are −0.40.
                    tmpdouble = .Item("TOTA").Total - tmpdouble2

                    ' Rounding to two decimals removes floating-point noise from the subtraction
                    ' before it is stored.
                    tmpdouble = Math.Round(tmpdouble, 2)

                    .Item("REDO").Total = tmpdouble

                    .Item("TOTA").Total = tmpdouble2

                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    '''     total(dias) de dias ausencia injustificada
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 wins. Otherwise days are counted only when PagoVigencia is "NO", so any
        ' other setting leaves the concept untouched. The window is the cut-off dates for
        ' TipoCorteAusentismo "A" and the period dates otherwise.
        Try

            With mCONCEPTOS

                Dim mTrabajador1 = mTRABAJADOR
                Dim mPeriodo1 = mPERIODO

                Dim mFechaInicial As Date
                Dim mFechaFinal As Date
                Dim mTotalDias As Integer = 0

                Dim rows As DataRow()
                Dim mCriterio As String

                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPeriodo1.FechaCorteInicial
                            mFechaFinal = mPeriodo1.FechaCorteFinal
                        Else
                            mFechaInicial = mPeriodo1.FechaInicial
                            mFechaFinal = mPeriodo1.FechaFinal
                        End If

                        ' A last movement that falls inside the window moves its start forward, so
                        ' absences before that movement are not counted.
                        If (mTrabajador1.FechaUltimoMov >= mFechaInicial) And (mTrabajador1.FechaUltimoMov <= mFechaFinal) Then
                            mFechaInicial = mTrabajador1.FechaUltimoMov
                        End If

                        ' Matches this worker's rows of tipo 'F' with fha194 inside the window;
                        ' apostrophes in the key are doubled for the filter expression.
                        mCriterio = "(cve146='" & mTrabajador1.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                        rows = gdtFALTAS.Select(mCriterio)

                        ' Each matching row counts as one day, so two rows on the same date count
                        ' twice.
                        mTotalDias = rows.Length

                        ' S-category periods cap the count at 6, e.g. 8 matching rows give 6.
                        If Mid(mPeriodo1.Categoria, 1, 1) = "S" And mTotalDias > 6 Then
                            mTotalDias = 6
                        End If

                        ' The computed count is also written to Cap1 so it stays alongside the
                        ' total.
                        .Item("DIASF").Cap1 = mTotalDias
                        .Item("DIASF").Total = mTotalDias

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity-leave days like DIASF, with three differences: there is no PagoVigencia
        ' condition, there is no cap, and it counts rows of tipo 'PP' in the absences table. A
        ' captured Cap1 still overrides the count.
        Try

            With mCONCEPTOS
                Dim mTrabajador1 = mTRABAJADOR
                Dim mPeriodo1 = mPERIODO

                Dim mFechaInicial As Date
                Dim mFechaFinal As Date
                Dim mTotalDias As Integer = 0

                Dim rows As DataRow()
                Dim mCriterio As String

                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPeriodo1.FechaCorteInicial
                        mFechaFinal = mPeriodo1.FechaCorteFinal
                    Else
                        mFechaInicial = mPeriodo1.FechaInicial
                        mFechaFinal = mPeriodo1.FechaFinal
                    End If

                    ' As in DIASF, a last movement inside the window moves the start of the count
                    ' to that date.
                    If (mTrabajador1.FechaUltimoMov >= mFechaInicial) And (mTrabajador1.FechaUltimoMov <= mFechaFinal) Then
                        mFechaInicial = mTrabajador1.FechaUltimoMov
                    End If

                    mCriterio = "(cve146='" & mTrabajador1.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                    rows = gdtAUSENTISMOSc.Select(mCriterio)

                    ' Each matching absence row counts as one day, and the same count is stored in
                    ' both Cap1 and Total.
                    mTotalDias = rows.Length

                    .Item("DPXP").Cap1 = mTotalDias
                    .Item("DPXP").Total = mTotalDias

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function


End Class
