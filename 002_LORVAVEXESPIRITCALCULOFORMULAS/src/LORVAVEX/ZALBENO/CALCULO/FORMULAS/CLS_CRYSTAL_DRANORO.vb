' Computes one worker's payroll concepts: attendance and productivity premiums, gasoline vouchers,
' the savings fund with its exempt and taxed split, and savings-fund refunds and liquidations.
' Every method reads and writes entries of the shared concept collection by key, setting Total and
' in most cases Exento and Gravado. Many also add their result into accumulators such as PGR1 or
' PSGR, so a later method sees what an earlier one wrote. A captured entry (Capturado) overrides
' the computed value, usually taking the first nonzero of Cap1, Cap2 and Cap3. p_44Z_LIQFAEMPTRAB_
' sums and then clears 44, 44A and 28, so it has to run after the methods that fill them. Errors
' are caught and shown in a message box, which leaves the collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.calculo.accesodatos.consultas
Imports MINETRA.CORE.UTILERIAS.LOGGING
Imports MINETRA.CORE.SEGURIDAD
Imports MINETRA.CORE
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Attendance premium 41A. It starts from the captured amount, or else from whatever Total
    ''' already holds, and then adds a fixed month-end bonus picked by position code. The result is
    ''' copied to 53E, added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                '***********************************************************

                If .Item("41A").Capturado Then
                    ' Cap2 wins over Cap1 when it is nonzero, so a zero Cap2 counts as not
                    ' entered. When 41A is not captured, Total keeps its previous value.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The bonus applies only to company 012 in a period flagged as month end. It is
                ' added on top of the captured or prior Total, so a captured 500 for position 605
                ' ends as 600.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid takes characters 5 to 7 of the trimmed position key, so "ABCD605X"
                    ' yields "605" and adds 100. A key shorter than five characters makes Mid
                    ' return an empty string, so no bonus is added.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100.0
                    End If

                    ' The three code groups do not overlap, so at most one bonus is added per
                    ' worker, e.g. "610" adds 150.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150.0
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80.0
                    End If

                End If


                '53 +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++@

                .Item("53E").Total = .Item("41A").Total

                ' PGR1 accumulates the premiums of this file, so each premium method must run once
                ' per calculation or its amount is counted twice.
                .Item("PGR1").Total += .Item("41A").Total

                ' No part of 41A is exempt, so Gravado equals Total.
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Perfect-attendance premium 41B. A captured Cap1 is used as is. Otherwise, only company 005
    ''' with branch 005 receives a computed value, and every other worker keeps the prior Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                '***********************************************************
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And _
                       mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' The value is the captured Cap1 of concept 40B, not its Total.
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If


                ' The final 41B Total, computed or inherited, is added to PGR1 and is fully
                ' taxable.
                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0.0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento


            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance premium 41C. It always mirrors its final amount into 40B, so 40B is overwritten
    ''' here whenever a value is set.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Holds DAUS minus DIASO, the days counted by DAUS that DIASO does not offset.
        Dim VAC As Double

        Try
            With mCONCEPTOS
                '***********************************************************
                If .Item("41C").Capturado Then
                    ' Cap1 is multiplied by the daily salary, e.g. Cap1 2 with SueldoDiario 400
                    ' gives 800.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' 40B takes the same amount, fully taxable.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The computed premium needs company 002, CategoriaFactor "S", worker type SNA
                    ' or SPA, and department 304 or 1022. Workers outside this group keep their
                    ' prior 41C Total and 40B is left as it was.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And _
                       mTRABAJADOR.CategoriaFactor = "S" And _
                       (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                       (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        ' The premium starts at one daily salary.
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario

                        ' Example: DAUS 1 and DIASO 0 give VAC 1, so the premium drops to 0. DAUS
                        ' 2 and DIASO 2 give VAC 0, so the premium is kept unless DIASR is
                        ' nonzero.
                        VAC = .Item("DAUS").Total - .Item("DIASO").Total                            '+++++##
                        If VAC <> 0 Or .Item("DIASR").Total <> 0 Then '+++++##
                            .Item("41C").Total = 0.0                  '+++++##
                        End If                                        '+++++##


                        ' 40B is set after the zeroing check, so it receives 0 when the premium
                        ' was cancelled.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0.0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                ' Whatever 41C ends with, including an inherited Total, is added to PGR1.
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento


            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Productivity premium 41D. Only a captured Cap1 changes Total, and the resulting Total is
    ''' added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                '***********************************************************
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If


                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0.0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento


            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sales productivity 41E follows the same pattern as 41D: captured Cap1 or prior Total, added
    ''' to PGR1, fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                '***********************************************************
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If


                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0.0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento


            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employee savings fund 42. It computes the amount from eligible days, the daily salary and a
    ''' rate by worker type. It caps the amount at a period ceiling and the exempt part at what
    ''' remains of a monthly ceiling, passes the taxable excess to PSGR, and in mode "F" zeroes
    ''' concepts not flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)


        ' mFaoroP is the period ceiling for the amount and mFaoro the remaining monthly exempt
        ' ceiling. mTopeFA is the rate applied to salary.
        Dim mm_DiasSueldoIntegrado, mDVAC, mFaoro, mFaoroP, mTopeFA As Double
        Dim mDias As Integer
        Dim mUMA_UTILIZAR, mUMA_EXENTO As Double

        Dim mFondoAhorroEmpleado As Double
        Dim mTotalDias1 As Double = 0.0#
        Dim mDAUS As Double = 0.0#

        Try
            '********************************************************************
            mPERIODO = mPERIODO
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mANUALES = mANUALES

            ' AplicaUma "SI" selects gPARAMS02.UMA_Diario and anything else selects
            ' SalarioMinimoDf. IIf evaluates both branches, so both parameters must be readable.
            mUMA_UTILIZAR = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Exento_UMA is read as a Boolean and picks the daily value used for the exempt
            ' ceiling, independently of the one used for the amount ceiling.
            mUMA_EXENTO = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mDVAC = mCONCEPTOS.Item("DVAC").Total
            ' In calculation mode "F" the DVAC days are left out of the ceiling and of the day
            ' count.
            If MOD_CALCULO = "F" Then
                mDVAC = 0.0
            End If

            ' With a daily value of 100, the base is 100 × 30 × 10 × 0.13 = 3900.
            mFaoroP = (mUMA_UTILIZAR * 30 * 10) * 0.13   '13% de UMA 
            ' The base is turned into a per-day figure (3900 / 30 = 130) and multiplied by the
            ' payable days. For example, 15 days gives a ceiling of 1950.
            mFaoroP = mFaoroP / 30 * (mCONCEPTOS.Item("DNOM").Total + mDVAC + mCONCEPTOS.Item("SEPD").Total +
                                mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

            ' Same monthly base but with the exempt daily value. The portion already exempted this
            ' month (EX42 monthly accumulation) is subtracted, e.g. 3900 − 2500 leaves 1400.
            mFaoro = (mUMA_EXENTO * 30 * 10) * 0.13   '13% de UMA 
            mFaoro = mFaoro - mANUALES.Item("EX42").AcumuladoMensual
            ' A month already at or past the ceiling leaves no exemption, so accumulating 4000
            ' gives 0 instead of −100.
            mFaoro = IIf(mFaoro <= 0, 0, mFaoro)

            mDias = mPERIODO.Dias
            With mCONCEPTOS
                ' With a captured value, Cap1 is the amount and a zero Cap1 means no fund. The
                ' whole amount becomes exempt without applying mFaoroP or mFaoro.
                If .Item("42").Capturado Then
                    If .Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                        mFondoAhorroEmpleado = .Item("42").Total
                    Else
                        mFondoAhorroEmpleado = 0.0
                        .Item("42").Total = mFondoAhorroEmpleado
                    End If

                    '****************************************************************
                    If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
                        mFondoAhorroEmpleado = 0.0
                        .Item("42").Cap1 = mFondoAhorroEmpleado
                        .Item("42").Cap2 = mFondoAhorroEmpleado
                        .Item("42").Cap3 = mFondoAhorroEmpleado
                        .Item("42").Total = mFondoAhorroEmpleado
                        .Item("42").Capturado = False
                    End If
                    '****************************************************************

                    .Item("42").Exento = mFondoAhorroEmpleado
                Else

                    'Opciones de  NO PAGO

                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        Exit Function
                    End If
                    ' Each no-pay list is searched for ",key,", so the parameter must hold
                    ' comma-separated keys with a comma before the first and after the last. A
                    ' match leaves the function before 42, EX42 and PSGR are updated, and the
                    ' method runs no further steps.
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                        Exit Function
                    End If

                    mm_DiasSueldoIntegrado = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                    ' The added days are vacation (zero in mode "F"), DIASC, DPEND and SEPD.
                    mTotalDias1 = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    ' Days counted by DAUS minus those offset by DIASO are taken away from the
                    ' integrated days.
                    mDAUS = .Item("DAUS").Total - .Item("DIASO").Total
                    ' Example: DVIG 15, extra days 0, DAUS 2 and DIASO 0 give 13 days.
                    mm_DiasSueldoIntegrado = .Item("DVIG").Total + mTotalDias1 - mDAUS

                    ' More deductions than days would give a negative amount, so the count is
                    ' floored at zero.
                    If mm_DiasSueldoIntegrado <= 0 Then
                        mm_DiasSueldoIntegrado = 0.0
                    End If

                    ' Worker types starting with "S" use the FondoAhorroSp rate and all others use
                    ' FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mTopeFA = gPARAMS02.FondoAhorroSp
                    Else
                        mTopeFA = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: SueldoDiario 400 × 13 days × a rate of 0.1 gives 520.
                    mFondoAhorroEmpleado = mTRABAJADOR.SueldoDiario * mm_DiasSueldoIntegrado * mTopeFA

                    ' In the computed branch Cap1 records the day count used, not an amount.
                    .Item("42").Cap1 = mm_DiasSueldoIntegrado
                    .Item("42").Total = mFondoAhorroEmpleado

                    '****************************************************************
                    If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then 'MODIFICADO EN FONACOT -"ENE_20"-
                        mFondoAhorroEmpleado = 0.0
                        .Item("42").Cap1 = mFondoAhorroEmpleado
                        .Item("42").Cap2 = mFondoAhorroEmpleado
                        .Item("42").Cap3 = mFondoAhorroEmpleado
                        .Item("42").Total = mFondoAhorroEmpleado
                        .Item("42").Capturado = False

                    End If
                    '****************************************************************

                    If mFondoAhorroEmpleado > mFaoroP Then
                        mFondoAhorroEmpleado = mFaoroP
                    End If
                    ' The exempt part is the smaller of the amount and the remaining monthly
                    ' ceiling. For example, 520 against 400 gives Exento 400, and the other 120 is
                    ' taxable.
                    If mFondoAhorroEmpleado > mFaoro Then
                        .Item("42").Exento = mFaoro
                    Else
                        .Item("42").Exento = mFondoAhorroEmpleado
                    End If
                End If


                'Termina Fondo de ahorro del trabajador

                .Item("42").Total = mFondoAhorroEmpleado
                .Item("EX42").Total = .Item("42").Exento

                ' Only the taxable excess goes to PSGR. Payroll type 6 adds nothing, since it
                ' pays no savings fund.
                If mPERIODO.TipoNomina <> 6 Then
                    ' Example: Total 520 with EX42 400 adds 120 to PSGR.
                    .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                End If


                ' Payroll type 6 clears the fund after the PSGR step was skipped, so nothing from
                ' 42 remains in this period.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0.0#
                    .Item("EX42").Total = 0.0#
                    .Item("42").Exento = 0.0#
                    .Item("42").Gravado = 0.0#
                End If


                ' For company 001, a worker flagged in the extra data has the fund amount taken
                ' off concept 13.
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then 'EJECUTIVA
                    'SI ES EJECUTIVA Y TIENE FONDO AHORRO, NO PAGA AGUINALDO
                    'OPCION
                    Dim vRow() As DataRow
                    Dim vEjecutiva As Boolean
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' stays a valid string literal.
                    vRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                    vEjecutiva = False
                    If vRow.Length > 0 Then
                        ' A missing row or a DBNull in COMP_EJECUTIVA counts as not flagged.
                        vEjecutiva = IIf(Not IsDBNull(vRow(0).Item("COMP_EJECUTIVA")), vRow(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If vEjecutiva Then
                        ' The reduction happens only when 13 is positive. It uses the final 42
                        ' Total, which is already 0 for payroll type 6, and 13 becomes fully
                        ' taxable.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0.0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If

                End If


            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
        '***********************************************************
    End Function


    ''' <summary>
    ''' Savings-fund interest 42A. A captured value takes the first nonzero of Cap1, Cap2 and Cap3,
    ''' or else 0. Exento and Gravado are always set to zero, whatever the Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS.Item("42A")
                '******************************************************************************************************
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If

                .Exento = 0.0
                .Gravado = 0.0
            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
        '***********************************************************

    End Function


    ''' <summary>
    ''' Gasoline vouchers 43. A captured Cap1 becomes Total, otherwise the prior Total stays. The
    ''' amount is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                '******************************************************************************************************
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0.0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
        '***********************************************************

    End Function


    ''' <summary>
    ''' Refund of the worker's savings fund into 44. Without a captured value it takes the balance
    ''' of saldo 54, and the whole amount is exempt and copied to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepto As CLS_CONCEPTO

        Try
            With mANUALES
                mConcepto = mCONCEPTOS.Item("44")
                '******************************************************************************************************
                If mConcepto.Capturado Then
                    ' First nonzero capture wins, e.g. Cap1 0 and Cap2 300 gives 300. All three
                    ' zero gives 0.
                    If mConcepto.Cap1 <> 0.0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0.0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0.0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0.0
                    End If
                Else
                    ' If no balance 54 exists, Total keeps its prior value.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        mConcepto.Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' EX44 mirrors the refund, so the exempt total tracks it one to one.
                mCONCEPTOS.Item("EX44").Total = mConcepto.Total
                mConcepto.Exento = mConcepto.Total
                mConcepto.Gravado = 0.0
            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
        '***********************************************************

    End Function

    ''' <summary>
    ''' Company-side counterpart of 44. It fills 44A from a capture or from saldo 54A, copies it to
    ''' EX44A and marks it fully exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepto As CLS_CONCEPTO

        Try
            With mANUALES
                mConcepto = mCONCEPTOS.Item("44A")
                '******************************************************************************************************
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0.0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0.0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0.0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0.0
                    End If
                Else
                    ' A missing balance 54A leaves the 44A Total unchanged.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        mConcepto.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                mCONCEPTOS.Item("EX44A").Total = mConcepto.Total
                mConcepto.Exento = mConcepto.Total
                mConcepto.Gravado = 0.0
            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
        '***********************************************************

    End Function


    ''' <summary>
    ''' Liquidation into concept 43. A captured value takes the first nonzero of Cap1 to Cap3.
    ''' Otherwise it uses the annual accumulation of 54 minus half of the 71 Total.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS.Item("43")
                '******************************************************************************************************
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else

                    ' Example: annual 54 of 10000 and a 71 Total of 3000 give 10000 − 1500 = 8500.
                    ' Exento and Gravado are not set here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                End If

            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
        '***********************************************************

    End Function


    ''' <summary>
    ''' Liquidation into 43A with the same rule and source concepts as the method above.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS.Item("43A")
                '******************************************************************************************************
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else

                    ' Uses the same inputs as the 43 computation, so without captures 43 and 43A
                    ' receive the same amount.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                End If

            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
        '***********************************************************

    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then zeroes the three sources, so only 44Z carries the
    ''' amount. It must run after those concepts are set.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                '******************************************************************************************************
                If .Item("44Z").Capturado Then
                    ' If 44Z is captured but all three fields are zero, Total keeps its prior
                    ' value.
                    If .Item("44Z").Cap1 <> 0.0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0.0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0.0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else

                    ' Example: 44 of 5000, 44A of 5000 and 28 of 200 give 10200.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                End If

                ' The sources are cleared whether or not 44Z was captured, so a captured 44Z also
                ' discards their amounts.
                .Item("44").Total = 0.0
                .Item("44A").Total = 0.0
                .Item("28").Total = 0.0

                ' Both Exento and Gravado are set to zero for 44Z, regardless of how EX44 and
                ' EX44A were filled.
                .Item("44Z").Exento = 0.0
                .Item("44Z").Gravado = 0.0
            End With


        Catch ex As Exception
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
        '***********************************************************

    End Function

End Class
End Namespace
