' Computes one payroll concept per function, each writing into an entry of the concept collection
' passed in: it reads the entry's captured values (Cap1, Cap2, Cap3) or, when the entry is not
' captured, a companion day-count entry. It multiplies days by the worker's SueldoDiario and sets
' Total, a zero Exento and Gravado. The functions share state only through that collection:
' captured branches write day-count entries such as DNOM, DIASF or DIASX, while p_01_Sueldo,
' p_02J_DESCANSO_X_VAC, P_02K_PERMISOS_AL_50 and p_03_Comisiones add their Total into PGR1 with
' +=. Because p_02_SeptimoDia adds to DNOM and may read "01".Total, p_01_Sueldo has to run before
' it. Each function catches its own exceptions and shows a message box, so a failure leaves that
' concept partly updated while the caller carries on.
Option Strict Off
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    'DESCRIPCION:  CLASE UTILIZADA PARA EL CALCULO DE LAS FORMULAS DEL TIPO DE NOMINA SOLIDARIO ADMIN

    'ARCHIVO: CALCULOS_SOL_ADMIN.CLS

    'UNIDAD DE NEGOCIOS: NOMINA



    Private OPERACION As String


    '01_SUELDO_
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' For a captured entry, Cap1 holds days and Cap2 an amount. With SueldoDiario 300 and Cap1
        ' 7, DNOM becomes 7 and Total becomes 2100.
        Try

            ' Only the unqualified .TipoNomina references below depend on these nested With
            ' blocks, and they bind to the innermost one, mPERIODO. Every other member access
            ' names its object explicitly.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Captured values take precedence in the order Cap1 (days), then Cap2
                        ' (amount). There is no Cap3 fallback here, unlike the other concepts, so
                        ' an entry captured with only Cap3 gets Total 0.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' DNOM receives the captured days. p_02_SeptimoDia later adds its
                                ' own captured days to this value, so this assignment has to
                                ' happen first.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1

                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' When the entry is not captured, the day count comes from DNOM when
                            ' PagoVigencia is exactly "NO", and from DVIG for any other value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS("DNOM").Total
                            Else
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS("DVIG").Total
                            End If

                            ' The kardex is loaded immediately before the validation call that
                            ' follows, and that order is kept in p_02_SeptimoDia as well.
                            mTRABAJADOR.LoadKardexBasico()

                            ' The validation is evaluated per company key and per payroll type of
                            ' the period. Both strings are trimmed before the call.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, .TipoNomina.ToString.Trim) Then
                                ' The worker object is passed to its own method, which leaves
                                ' vig_sueldo_diario set. That value is taken as the whole amount
                                ' without multiplying by Cap1, although Cap1 still holds the day
                                ' count set above.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim)
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Here the amount is wage times the days copied above, for example
                                ' 300 × 7 = 2100.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            End If
                        End If

                        ' With Exento fixed at zero, Gravado always equals Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                        ' PGR1 is accumulated and never reset here, so calling this function twice
                        ' for the same worker adds the salary twice.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With

        Catch ex As Exception
            ' An exception skips every remaining assignment, so Total, Gravado and PGR1 may be
            ' left inconsistent with each other.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)

        End Try
    End Function

    '02_SEPTIMO_DIA_
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The seventh day applies only when the period's Categoria starts with "S". For any other
        ' category, Total is zeroed and Exento and Gravado keep whatever values they already had.
        Try

            With mPERIODO
                With mCONCEPTOS.Item("02")

                    ' Zeroing Total up front guarantees a 0 result when the category check fails.
                    .Total = 0

                    ' Mid$ with start 1 and length 1 takes the first character. An empty Categoria
                    ' gives "" and so falls through to the zero result.
                    If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                        If .Capturado Then
                            ' Captured Cap1 is days: Total is days times wage, the days are added
                            ' to DNOM, and SEPD is overwritten. With Cap1 1 and wage 300, Total is
                            ' 300 and DNOM goes from 7 to 8.
                            If .Cap1 <> 0 Then
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                                mCONCEPTOS.Item("DNOM").Total += .Cap1
                                mCONCEPTOS.Item("SEPD").Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ' Cap3 is accepted as an amount only when both Cap1 and Cap2 are zero.
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else

                            ' When the entry is not captured, Cap1 comes from SEPD's Cap1 if
                            ' PagoVigencia is "NO", otherwise from SEPD's Total. This differs from
                            ' p_01_Sueldo, which reads Total in both cases.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                            Else
                                .Cap1 = mCONCEPTOS.Item("SEPD").Total
                            End If
                            mTRABAJADOR.LoadKardexBasico()
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
                                ' This branch depends on "01".Total already being computed. For
                                ' example, 2100 × 0.1666 = 349.86.
                                .Total = mCONCEPTOS.Item("01").Total * 0.1666
                            Else
                                ' This branch uses DVIG days whatever PagoVigencia says. For
                                ' example, 300 / 6 × 6 = 300.
                                .Total = mTRABAJADOR.SueldoDiario / 6 * mCONCEPTOS.Item("DVIG").Total
                            End If
                        End If
                        ' Exento and Gravado are set only inside the category branch, and this
                        ' concept is not added to PGR1.
                        mCONCEPTOS.Item("02").Exento = 0
                        mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            ' The prefix in the message identifies which formula failed.
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)

        End Try

    End Function

    '02A_FALTA_INJUST_
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Unjustified absences are a deduction. Captured Cap1 days, or the days taken from DIASF,
        ' give a negative Total, so 2 days at 300 yields -600.
        Try

            With mCONCEPTOS.Item("02A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASF receives the captured days only in this branch. A Cap2 or Cap3
                        ' capture leaves DIASF unchanged.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are copied without flipping the sign, so the entered
                        ' amount must already carry the sign wanted in Total.
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If
                Else
                    ' When the entry is not captured, Cap1 mirrors DIASF so the entry shows the
                    ' days the amount was derived from.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                ' Gravado ends up negative whenever Total is a deduction.
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)

        End Try
    End Function

    '02B_INCAPACIDAD_EG_
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Same deduction pattern as p_02A_FaltaInjust, keyed on "02B", with DINCAP as the
        ' day-count entry. For example, 3 days at 300 gives -900.
        Try

            With mCONCEPTOS.Item("02B")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DINCAP is overwritten only when Cap1 is nonzero.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When the entry is not captured, the days come from DINCAP. A zero there
                    ' gives a Total of 0, or -0.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)

        End Try


    End Function

    '02C_INCAPACIDAD_MATERNIDAD_
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02C", using DIASM for the day count.
        Try

            With mCONCEPTOS.Item("02C")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASM is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)

        End Try

    End Function

    '02D_INCAPACIDAD_RIESGO_TRAB_
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02D", using DIAST for the day count.
        Try

            With mCONCEPTOS.Item("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIAST is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)

        End Try

    End Function

    '02E_PERMISO_SOLIDARIO_
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02E", using DIASO for the day count.
        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASO is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)

        End Try

    End Function

    '02F_PERMISO_S_SUELDO_
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02F", using DIASP for the day count.
        Try

            With mCONCEPTOS.Item("02F")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASP is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try


    End Function

    '02G_RETARDOS_
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02G", using DIASR for the day count. Cap1 is multiplied by
        ' the daily wage, so it is treated as days.
        Try

            With mCONCEPTOS.Item("02G")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASR is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)

        End Try

    End Function

    '02H_SUSPENDIDO_
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02H", using DIASS for the day count.
        Try

            With mCONCEPTOS.Item("02H")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASS is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)

        End Try


    End Function

    '02I_PERMISO_C_SUELDO_
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same structure as the deductions, but without the -1 factor, so paid permission days add
        ' to pay. For example, 2 days at 300 gives +600, keyed on DIASC.
        Try


            With mCONCEPTOS.Item("02I")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' A positive Total here means Gravado is positive as well.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)

        End Try

    End Function

    '02J_DESCANSO_X_VAC_
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Vacation rest days on "02J" follow the positive pattern, using DIASX. This variant does
        ' not add to PGR1.
        Try

            With mCONCEPTOS.Item("02J")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        ' DIASX is set from captured days so that the not-captured branch of
                        ' either "02J" function reads the same count.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)

        End Try

    End Function

    '02J_DESCANSO_X_VAC_
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' This is a second formula that also writes entry "02J". Here a captured Cap1 is taken as
        ' the amount rather than as days, and the result is added to PGR1. Whichever of the two
        ' "02J" functions runs last determines Total.
        Try

            With mCONCEPTOS
                ' .SueldoDiario below binds to mTRABAJADOR, the innermost With.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("02J").Capturado Then
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap1
                    Else
                        mCONCEPTOS.Item("02J").Cap1 = mCONCEPTOS.Item("DIASX").Total
                        ' When the entry is not captured, the amount is DIASX days times the wage,
                        ' for example 5 × 300 = 1500.
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("DIASX").Total * .SueldoDiario
                    End If
                    ' PGR1 is accumulated without any reset, so each call adds this Total again.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("02J").Total
                    mCONCEPTOS.Item("02J").Exento = 0.0#
                    mCONCEPTOS.Item("02J").Gravado = mCONCEPTOS.Item("02J").Total - mCONCEPTOS.Item("02J").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' For "02K", only a captured entry sets Total, directly from Cap1. When the entry is not
    ''' captured, Total keeps whatever value it already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                ' The += adds the existing Total on every call, including the not-captured case.
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With


        Catch ex As Exception
            ' Unlike the other handlers, this one joins the message with +. Both operands are
            ' strings, so the result is the same text.
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " + ex.Message)

        End Try
    End Function

    '02L_FALTA_JUSTIFICADA_
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same deduction pattern on "02L", using DIASJ for the day count.
        Try


            With mCONCEPTOS.Item("02L")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASJ is updated only from a nonzero Cap1.
                        mCONCEPTOS.Item("DIASJ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                    .Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)

        End Try


    End Function

    '02M_DIAS_PAGADOS_+[=_DIAS_PAGADOS]_
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Only a captured entry changes Total: Cap1 days become a negative amount, and Cap2 is
        ' copied as entered. When the entry is not captured, the existing Total is kept and only
        ' Gravado is recomputed from it.
        Try

            With mCONCEPTOS.Item("02M")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' For example, Cap1 1 with wage 300 gives -300. No day-count entry is
                        ' written here.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)

        End Try

    End Function

    '02P_PERMISO_PATERNIDAD_
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured Cap1 is taken as the amount itself, not as days, and Cap2 and Cap3 are
        ' ignored. When the entry is not captured, DPXP days times the wage is used, for example 5
        ' × 300 = 1500.
        Try


            With mCONCEPTOS.Item("02P")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors DPXP so that the entry records the days behind the computed
                    ' amount.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)

        End Try


    End Function

    '03_COMISIONES_
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' No Capturado check is made: the first nonzero among Cap1, Cap2 and Cap3 becomes Total.
        ' If all three are zero, Total keeps its previous value, and that value is still added to
        ' PGR1.
        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ' For example, Cap1 0 and Cap2 1500 give Total 1500 and add 1500 to PGR1.
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' PGR1 collects this amount together with the salary and the "02J" and "02K"
                ' amounts added by the other functions.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            ' Any exception leaves PGR1 either not yet updated or already increased, depending on
            ' where the failure occurred.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function


End Class
