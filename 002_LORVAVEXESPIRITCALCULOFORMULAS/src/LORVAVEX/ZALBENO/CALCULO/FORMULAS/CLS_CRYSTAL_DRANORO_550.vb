' Computes payroll concepts for one worker: attendance and productivity bonuses, a savings-fund
' contribution, its interest, refunds and liquidation. Every method reads and writes entries of
' the shared concepts collection, keyed by code. Each sets an entry's Total either from captured
' values (Cap1 to Cap3) when Capturado is set, or from worker, period, balance and global
' parameter data. It then splits that Total into Exento and Gravado, and most methods add the
' result to an accumulator such as PGR1 or PSGR. Accumulators are incremented, and some entries
' are copied into or cleared from others (41A into 53E, 42 into EX42, 44, 44A and 28 into 44Z). So
' each method must run once per calculation, with producers before consumers. Each method catches
' its own exceptions and shows them in a message box, and any entries already written keep their
' values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports LORVAVEX.ZALBENO.FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CONSULTAS.FORMULARIOS.FORM_REPORTE
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.DATABASE
Imports LORVAVEX.ZALBENO.COLLECTIONS
Imports LORVAVEX.ZALBENO.CONSULTAS

Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_CRYSTAL_DRANORO_550
        Implements I_FORMULARIO

        ''' <summary>
        ''' Sets bonus 41A from the captured amount, adds fixed month-end amounts for certain
        ''' position codes, mirrors the result into 53E and adds it to PGR1; when 41A is not
        ''' captured, its Total keeps whatever value it already held before the additions.
        ''' </summary>
        Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mCONCEPTOS

                    ' A nonzero Cap2 takes priority over Cap1, so Cap1 is only used when Cap2 is
                    ' zero.
                    If .Item("41A").Capturado Then
                        If .Item("41A").Cap2 <> 0 Then 'incapacidad
                            .Item("41A").Total = .Item("41A").Cap2
                        Else
                            .Item("41A").Total = .Item("41A").Cap1
                        End If
                    End If

                    ' The additions only apply on the period flagged IsMesFin; And does not
                    ' short-circuit, so both sides are always evaluated.
                    If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                        ' Mid takes characters 5 to 7 of the trimmed position code, e.g.
                        ' "ABCD605X" gives "605" and adds 100; a code shorter than five characters
                        ' yields an empty string and matches none of the lists.
                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                            .Item("41A").Total += 100
                        End If

                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                            .Item("41A").Total += 150
                        End If

                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                            .Item("41A").Total += 80
                        End If

                    End If

                    ' 53E receives the final 41A after the month-end additions, and PGR1 is
                    ' incremented rather than assigned, so running this method twice would count
                    ' 41A twice.
                    .Item("53E").Total = .Item("41A").Total
                    .Item("PGR1").Total += .Item("41A").Total
                    ' The whole amount is treated as taxable: Exento is forced to zero, so Gravado
                    ' equals Total.
                    .Item("41A").Exento = 0
                    .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets bonus 41B from Cap1 when captured; otherwise, only for one company/branch pair,
        ''' copies Cap1 of concept 40B (its captured value, not its Total). In every other case the
        ''' existing Total is kept, then added to PGR1 as fully taxable.
        ''' </summary>
        Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mCONCEPTOS

                    If .Item("41B").Capturado Then
                        .Item("41B").Total = .Item("41B").Cap1
                    Else

                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("41B").Total = .Item("40B").Cap1
                        End If

                    End If

                    .Item("PGR1").Total += .Item("41B").Total
                    .Item("41B").Exento = 0
                    .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes bonus 41C as days times daily wage and mirrors it into concept 40B, including
        ''' 40B's Exento/Gravado split.
        ''' </summary>
        Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mCONCEPTOS

                    If .Item("41C").Capturado Then
                        ' Cap1 is read as a number of days, e.g. 2 days at a daily wage of 400
                        ' gives 800.
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    Else

                        ' Without a capture, the bonus only applies when company, CategoriaFactor,
                        ' worker type and department all match; otherwise 41C and 40B are left
                        ' untouched.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or
                           mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                            .Item("41C").Total = mTRABAJADOR.SueldoDiario
                            ' The bonus is one day's wage, and it is lost when DAUS differs from
                            ' DIASO or DIASR is nonzero, e.g. DAUS 2 and DIASO 0 give mAux 2 and a
                            ' total of 0.
                            Dim mAux As Double = .Item("DAUS").Total - .Item("DIASO").Total

                            If mAux <> 0 Or .Item("DIASR").Total <> 0 Then
                                .Item("41C").Total = 0
                            End If

                            ' 40B is only written inside the eligible branch, so for non-eligible
                            ' workers it keeps its previous value.
                            .Item("40B").Total = .Item("41C").Total
                            .Item("40B").Exento = 0
                            .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                        End If

                    End If

                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

                End With

            Catch ex As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Productivity bonus 41D: takes Cap1 when captured, otherwise keeps the existing Total,
        ''' and adds it to PGR1 as fully taxable.
        ''' </summary>
        Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
        ''' Sales productivity bonus 41E follows the same rule as 41D: Cap1 when captured, otherwise
        ''' the existing Total, added to PGR1 with no exempt part.
        ''' </summary>
        Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
        ''' Computes the savings-fund contribution 42 and its exempt part EX42, and adds the taxable
        ''' difference to PSGR. MOD_CALCULO "F" ignores vacation days and clears the concept unless
        ''' it is flagged IsFiniquito. A jump to FINAL skips everything for workers whose department
        ''' or position is on a no-pay list.
        ''' </summary>
        Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object

            ' Monthly exempt ceiling, prorated by the days actually counted in the period.
            Dim mFONDO_AHORRO_EXENTO_X_MES As Double
            ' Remaining exempt room after subtracting what EX42 has already accumulated this
            ' month; never below zero.
            Dim mEXENTO_X_QUINCENA As Double
            Dim mFALTISTA_CC_SS As Double = 0

            Dim mDAUS As Double = 0

            Try

                With mPERIODO

                    With mTRABAJADOR

                        With mCONCEPTOS

                            '***************************************************************************************************
                            '2021-05-26 SE AGREGARON INCAPACIDADES CON SUELDO 
                            '***************************************************************************************************
                            Dim mVALOR_FONDO_AHORRO As Double =
                                IIf(mCONCEPTOS.Item("42").AplicaUma = "SI",
                                    gPARAMS02.UMA_Diario,
                                    gPARAMS02.SalarioMinimoDf)

                            ' Base for the exempt room, chosen separately through the Exento_UMA
                            ' flag.
                            Dim mEXENTO_FONDO_AHORRO As Double =
                                IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim mPAGADO As Double

                            Dim mDVAC As Double = .Item("DVAC").Total

                            ' In mode "F" vacation days are left out of both the ceiling and the
                            ' day count used for the contribution.
                            If MOD_CALCULO = "F" Then
                                mDVAC = 0
                            End If

                            ' The base times 30, 10 and 0.13 equals 39 times the base, e.g. a base
                            ' of 100 gives 3900 per month.
                            mFONDO_AHORRO_EXENTO_X_MES = mVALOR_FONDO_AHORRO * 30 * 10 * 0.13

                            ' The monthly amount is turned into a daily rate and multiplied by the
                            ' counted days, e.g. 3900 / 30 * 15 days gives 1950.
                            mFONDO_AHORRO_EXENTO_X_MES =
                                mFONDO_AHORRO_EXENTO_X_MES / 30 * (.Item("DNOM").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                            mEXENTO_X_QUINCENA = mEXENTO_FONDO_AHORRO * 30 * 10 * 0.13
                            ' e.g. 3900 minus an accumulated EX42 of 3000 leaves 900 of exempt
                            ' room; the next line floors a negative result at zero.
                            mEXENTO_X_QUINCENA = mEXENTO_X_QUINCENA - mANUALES.Item("EX42").AcumuladoMensual
                            mEXENTO_X_QUINCENA = IIf(mEXENTO_X_QUINCENA <= 0, 0, mEXENTO_X_QUINCENA)

                            Dim mDIAS_DEL_MES As Integer = mPERIODO.Dias

                            ' For a captured contribution Cap1 is the paid amount, and the full
                            ' paid amount becomes Exento with no ceiling applied.
                            If mCONCEPTOS.Item("42").Capturado Then

                                If .Item("42").Cap1 <> 0 Then
                                    .Item("42").Total = .Item("42").Cap1
                                    mPAGADO = .Item("42").Total
                                Else
                                    mPAGADO = 0
                                    .Item("42").Total = mPAGADO
                                End If

                                ' Outside a finiquito, mode "F" wipes the captures and clears
                                ' Capturado, so the paid and exempt amounts become zero.
                                If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                    mPAGADO = 0
                                    mCONCEPTOS.Item("42").Cap1 = mPAGADO
                                    mCONCEPTOS.Item("42").Cap2 = mPAGADO
                                    mCONCEPTOS.Item("42").Cap3 = mPAGADO
                                    mCONCEPTOS.Item("42").Total = mPAGADO
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                .Item("42").Exento = mPAGADO
                            Else

                                ' InStr returns a position, which is treated as True when nonzero.
                                ' The list must hold entries wrapped in commas, e.g. ",304," is
                                ' found in ",100,304,"; an entry at either end only matches if the
                                ' list itself begins and ends with a comma.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then GoTo FINAL

                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then GoTo FINAL

                                Dim mDIAGUI As Double

                                '*************************************************************************************
                                'QUITAR FONDO DE AHORRO A LAS FALTAS DE ASISTENCIA aNTE EJECUCION SINPE
                                '*************************************************************************************
                                mDIAGUI = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                                '*************************************************************************************

                                'HASTA ESTA VERSION AHORA SE CALCULA POR VIGENCIAS/FONDO DE AHORRO A LAS FALTAS DE ASISTENCIA aNTE EJECUCION SINPE
                                mFALTISTA_CC_SS = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                                ' DAUS minus DIASO is subtracted from the counted days.
                                mDAUS = .Item("DAUS").Total - .Item("DIASO").Total

                                ' e.g. DVIG 15, no vacation, DIASC, DPEND or SEPD days, DAUS 2 and
                                ' DIASO 0 give 15 + 0 - 2 = 13 days; the next check floors a
                                ' negative count at zero.
                                mDIAGUI = .Item("DVIG").Total + mFALTISTA_CC_SS - mDAUS

                                If mDIAGUI <= 0 Then
                                    mDIAGUI = 0
                                End If

                                Dim mPORCENTAJE_FONDO_AHORRO As Double
                                ' Worker types starting with "S" use FondoAhorroSp, all others
                                ' FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    mPORCENTAJE_FONDO_AHORRO = gPARAMS02.FondoAhorroSp
                                Else
                                    mPORCENTAJE_FONDO_AHORRO = gPARAMS02.FondoAhorroCp
                                End If

                                ' e.g. a daily wage of 500 over 13 days at a rate of 0.13 gives
                                ' 845.
                                mPAGADO = mTRABAJADOR.SueldoDiario * mDIAGUI * mPORCENTAJE_FONDO_AHORRO

                                ' Cap1 is overwritten with the day count used, so a later run sees
                                ' the days rather than an amount.
                                .Item("42").Cap1 = mDIAGUI
                                .Item("42").Total = mPAGADO  'no estaba
                                If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                    mPAGADO = 0
                                    mCONCEPTOS.Item("42").Cap1 = mPAGADO
                                    mCONCEPTOS.Item("42").Cap2 = mPAGADO
                                    mCONCEPTOS.Item("42").Cap3 = mPAGADO
                                    mCONCEPTOS.Item("42").Total = mPAGADO
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The paid amount is capped at the prorated monthly ceiling before
                                ' the exempt split, and because Total is reassigned from mPAGADO
                                ' below, the cap also lowers Total.
                                If mPAGADO > mFONDO_AHORRO_EXENTO_X_MES Then
                                    mPAGADO = mFONDO_AHORRO_EXENTO_X_MES
                                End If

                                ' Exento is the smaller of the capped payment and the remaining
                                ' exempt room, e.g. 1950 paid with 900 of room gives 900 exempt.
                                If mPAGADO > mEXENTO_X_QUINCENA Then
                                    .Item("42").Exento = mEXENTO_X_QUINCENA
                                Else
                                    .Item("42").Exento = mPAGADO
                                End If

                            End If

                            ' Both branches end here, so Total always equals mPAGADO: the captured
                            ' amount, or the capped computed amount.
                            .Item("42").Total = mPAGADO

                            .Item("EX42").Total = .Item("42").Exento

                            ' Only the non-exempt part reaches PSGR, e.g. 1950 - 900 adds 1050.
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)


                            ' Payroll type 6 zeroes concept 42 and EX42 after PSGR has already
                            ' been increased above. That PSGR amount is taken back out first.
                            If mPERIODO.TipoNomina = 6 Then
                                .Item("PSGR").Total -= (.Item("42").Total - .Item("EX42").Total)
                                .Item("42").Total = 0
                                .Item("EX42").Total = 0

                                .Item("42").Exento = 0
                                .Item("42").Gravado = 0
                            End If

                            '**************************************************************************************************************
                            'AGOSTO 2023
                            'ESTE PROCEDIMIENTO SOLO PARA ZALBENO/001 
                            'OBTENER COMPENSACION EJECUTIVA EN FONDO DE AHORRO/AL PARECER SE HA TOMADO EN CUENTA PARA QUE NO SE PAGUE AGUINALDO
                            'AUN QUE YA SE DEFINIO PAGAR EL TOTAL DE SU AGUINALDO
                            '**************************************************************************************************************
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                                ' Looks up the worker's extra data; quotes in the worker key are
                                ' doubled so the filter expression stays valid, and only the first
                                ' matching row is used.
                                Dim mDatosExtras() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim mCOMP_EJECUTIVA As Boolean = False


                                If mDatosExtras.Length > 0 Then
                                    ' A DBNull COMP_EJECUTIVA counts as False; with Option Strict
                                    ' Off the column value is converted to Boolean implicitly.
                                    mCOMP_EJECUTIVA = IIf(Not IsDBNull(mDatosExtras(0).Item("COMP_EJECUTIVA")),
                                                                                        mDatosExtras(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                If mCOMP_EJECUTIVA Then
                                    '1) QUITAR EL VALOR PAGADO A FONDO DE AHORRO HASTA LA LIQUIDACION

                                    If .Item("13").Total > 0 Then
                                        ' The savings-fund total is taken out of concept 13 only
                                        ' when 13 is already positive, then 13 is fully taxable.
                                        .Item("13").Total -= .Item("42").Total
                                        .Item("13").Exento = 0
                                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                    End If

                                End If

                            End If
                        End With
                    End With
                End With


' Jump target for the no-pay lists: 42, EX42 and PSGR are left as they were before the call.
FINAL:
            Catch ex As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Savings-fund interest 42A takes the first nonzero of Cap1, Cap2, Cap3 when captured, or
        ''' zero if all are zero. It is not added to any accumulator, and both Exento and Gravado
        ''' are set to zero.
        ''' </summary>
        Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


            Try

                With mCONCEPTOS.Item("42A")

                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    End If

                    .Exento = 0
                    .Gravado = 0

                End With

            Catch ex As Exception
                MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses the shorter parameter list. Takes Cap1 into concept 43 when captured and adds it to
        ''' PGR1 as fully taxable; p_43_LiquidacionFondoAhorroTrabajador writes the same concept 43.
        ''' </summary>
        Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
        ''' Refund 44: the first nonzero capture, otherwise the balance of saldo "54" when one
        ''' exists. If no balance exists, the previous Total stays. The whole amount is exempt and
        ''' is mirrored into EX44.
        ''' </summary>
        Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mANUALES
                    With mCONCEPTOS.Item("44")

                        If .Capturado Then

                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If

                        Else

                            ' A missing balance entry is checked before reading Saldo.
                            If Not mSALDOS.Item("54") Is Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                            End If

                        End If

                        mCONCEPTOS.Item("EX44").Total = .Total

                        .Exento = .Total
                        .Gravado = 0
                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Refund 44A follows the same rules as p_44 but reads the balance of saldo "54A", and
        ''' mirrors the exempt total into EX44A.
        ''' </summary>
        Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mANUALES
                    With mCONCEPTOS.Item("44A")

                        If .Capturado Then

                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If

                        Else

                            If Not mSALDOS.Item("54A") Is Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                            End If

                        End If

                        mCONCEPTOS.Item("EX44A").Total = .Total

                        .Exento = .Total
                        .Gravado = 0
                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Liquidation into concept 43: the first nonzero capture, or, when not captured, the
        ''' annual accumulation of 54 minus half of concept 71's Total.
        ''' </summary>
        Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mCONCEPTOS.Item("43")

                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    End If
                    If Not .Capturado Then
                        ' Division binds tighter than subtraction, e.g. an annual 54 of 1000 and a
                        ' 71 of 200 give 1000 - 100 = 900.
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 43A uses the same rules and the same formula from 54 and 71 as
        ''' p_43_LiquidacionFondoAhorroTrabajador.
        ''' </summary>
        Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                With mCONCEPTOS.Item("43A")

                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    End If
                    If Not .Capturado Then
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Combines refunds 44, 44A and concept 28 into 44Z, then zeroes the three sources so the
        ''' amount appears only once; it must therefore run after p_44 and p_44A.
        ''' </summary>
        Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Try

                With mCONCEPTOS

                    If .Item("44Z").Capturado Then


                        ' Unlike the other capture chains, when all three captures are zero no
                        ' Else applies and the existing 44Z Total is kept.
                        If .Item("44Z").Cap1 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap1
                        ElseIf .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        ElseIf .Item("44Z").Cap3 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap3
                        End If

                    Else

                        ' e.g. 44 = 500, 44A = 500 and 28 = 50 give 1050.
                        .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                    End If

                    ' Only the Totals are cleared; EX44 and EX44A keep the amounts copied into
                    ' them earlier.
                    .Item("44").Total = 0
                    .Item("44A").Total = 0
                    .Item("28").Total = 0

                    ' Both Exento and Gravado of 44Z are set to zero, and it is not added to any
                    ' accumulator.
                    .Item("44Z").Exento = 0
                    .Item("44Z").Gravado = 0

                End With

            Catch ex As Exception
                MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
            End Try
        End Function

    End Class

End Namespace
