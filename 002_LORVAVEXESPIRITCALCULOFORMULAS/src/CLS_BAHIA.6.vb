' Computes payroll deduction concepts and two absence day counts for one worker in one period,
' each method reading the captured fields (Capturado, Cap1 to Cap3) of one concept code in the
' concept collection and writing that concept's Total. Several methods read totals that other
' methods must already have set: 66 needs the total of 56, 59 needs PERC, DVIG, DPEND and SEPD,
' and 58A needs the annual PERC accumulation. AJUS and REDO both rewrite TOTA or CHEQ and add
' their result to DEDU, so they belong after the pay totals and the order between them changes
' what each one yields. DIASF and DPXP count rows in shared global absence tables for the worker's
' key within a date window. Every method traps its own exceptions and shows them in a message box,
' leaving any totals not yet written as they were, and none sets a return value, so callers rely
' only on the changes made to the collection.
Option Strict Off
Option Explicit On


Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.CALC.Calculo_Salario

Partial Public Class CLS_BAHIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 56A from the first nonzero of Cap1, Cap2, Cap3; if all three are zero, Total is
    ''' not touched and keeps whatever it held before. Example: Cap1 = 0, Cap2 = 150, Cap3 = 90
    ''' gives Total 150.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '---------------------------------------------
        'Ajuste de pago excedente del infonavit
        '----------------------------------------------
        Const Siguiente = 25

        Try

            With mCONCEPTOS

                ' The ElseIf chain gives Cap1 priority over Cap2 and Cap2 over Cap3; later
                ' captures are ignored once an earlier one is nonzero.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same priority chain as 56A applied to concept 56C: first nonzero of Cap1, Cap2, Cap3 becomes
    ''' Total, otherwise Total is left unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union fee for concept 58: a captured amount overrides everything, otherwise only workers
    ''' whose trimmed CategoriaFactor is "S" get the fixed amount from gPARAMS02; anyone else keeps
    ''' the prior Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '--------------------------------
        'CUOTA SINDICAL
        '--------------------------------

        Const Siguiente = 59

        Dim oPeriodo As CLS_PERIODO

        Try

            With mCONCEPTOS

                oPeriodo = mPERIODO

                ' Capture wins even when Cap1 is zero, so capturing a zero forces the fee to 0 and
                ' suppresses the automatic amount for an "S" worker.
                If .Item("58").Capturado Then

                    '--------------------------------------------------------
                    'Cuando la cuota se calcule por una cantidad por semana
                    '--------------------------------------------------------
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If


                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Fixed per-period amount, not scaled by days worked or by pay.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union enrollment for concept 58A: captured Cap1 (or 0) wins; otherwise an "S" worker is
    ''' charged gPARAMS02.InscripcionSindical only while the annual PERC accumulation in mANUALES is
    ''' exactly zero, so once any perception has accumulated in the year the charge stops.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '--------------------------------------------------------------------------
        '1) La inscripcion sindical se cobra una sola vez por trabajador esruta
        '2) Primera semana cuando aparece por primera ves
        '----------------------------------------------------------------------------
        Const Siguiente = 59

        Try

            With mCONCEPTOS

                If .Item("58A").Capturado Then

                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                    ' The And operator evaluates both sides, so the annual PERC lookup in mANUALES
                    ' happens for every uncaptured worker, not only those in category "S".
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extraordinary fee for concept 58B, taken only from a captured Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 70

        Try

            With mCONCEPTOS

                Dim oPeriodo As CLS_PERIODO

                oPeriodo = mPERIODO

                ' Resetting first makes the uncaptured case end at 0 instead of keeping a Total
                ' left from an earlier pass over the same collection.
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                Else
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dining-room charge for concept 59: a captured Cap1 (or 0) wins; otherwise the charge is the
    ''' per-day food amount times the days counted in the period, subject to the global switch and
    ''' the worker's dining status.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-------------------------------------------------------
        'COMEDOR DE EMPLEADOS
        '-----------------------------------------------------
        'Nota: Se calcula en caso de que el trabajador debe usar el comedor
        Const Siguiente = 60

        Try

            With mCONCEPTOS

                Dim DiasLaborados%, SM_Local#
                Dim EstadoComedor$

                Dim SM_MAXIMO As Double, TRABAJADOR As CLS_TRABAJADORc, oPERIODO As CLS_PERIODO
                Dim rows() As DataRow
                TRABAJADOR = mTRABAJADOR
                oPERIODO = mPERIODO

                ' The minimum wage is read from gPARAMS02 here.
                SM_Local = gPARAMS02.SalarioMinimoDf
                SM_MAXIMO = SM_Local * 2 * 1.2

                If .Item("59").Capturado Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else

                    EstadoComedor = ""
                    ' Finds the worker's extra-data rows by trimmed key; only the first matching
                    ' row's uso_comedor is used, and a missing row or DBNull leaves the status
                    ' empty.
                    rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "'")
                    If rows.Length > 0 Then
                        ' IIf returns Object and is assigned to a String, which Option Strict Off
                        ' permits.
                        EstadoComedor = IIf(Not IsDBNull(rows(0)!uso_comedor), rows(0)!uso_comedor, "")
                    End If

                    ' All three must hold: the discount switch is on, perceptions are positive,
                    ' and the status does not start with "N" after trim and upper-casing; an empty
                    ' status therefore counts as using the dining room.
                    If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Not Mid(EstadoComedor.Trim.ToUpper, 1, 1) = "N" Then

                        'Verificar si hay al menos un dia trabajado
                        DiasLaborados = CInt(.Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total)
                        ' Deducts 1 day when TipoNomina is 1 and 2 days for any other type.
                        ' Example: DVIG 5 + DPEND 1 + SEPD 1 = 7, TipoNomina 1 leaves 6; with
                        ' Alimentos 30 the charge is 180. CInt rounds the summed total to the
                        ' nearest integer, halves to even.
                        DiasLaborados = DiasLaborados - IIf(oPERIODO.TipoNomina = 1, 1, 2)

                        ' Zero or negative days give a charge of 0 rather than a negative
                        ' deduction.
                        .Item("59").Total = IIf(DiasLaborados > 0, gPARAMS02.Alimentos * DiasLaborados, 0)

                    End If

                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Life-insurance concept 60A: reset to 0 and then set from a captured nonzero Cap1, so an
    ''' uncaptured concept always ends at 0.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 61

        Try

            With mCONCEPTOS

                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If
                Else
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Salary advance for concept 61: Cap1 is a number of days valued at the daily wage and Cap2 a
    ''' fixed amount added on top. Example: SueldoDiario 200, Cap1 2, Cap2 50 gives 450.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 64

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                ' Written unconditionally, so with nothing captured the total becomes 0 rather
                ' than keeping an earlier value.
                .Item("61").Total = TRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2


            End With

        Catch exc As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Other deductions for concept 65 use the same Cap1, Cap2, Cap3 priority chain; all zeros
    ''' leave Total unchanged.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Const Siguiente = 67

        Try

            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 65A is set only when captured; an uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Const Siguiente = 68

        Try

            With mCONCEPTOS

                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " + exc.Message)
        End Try

    End Function


    ''' <summary>
    ''' Retroactive concept 65B uses the same formula as 61: Cap1 days times the daily wage plus
    ''' Cap2. Example: Cap1 3, SueldoDiario 150, Cap2 20 gives 470.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 69

        Try
            With mCONCEPTOS

                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

            End With

        Catch exc As Exception
            MessageBox.Show("d_65B_GAFETES_() : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concepts 65C, 65E, 69, 73, 85 and 86 copy Cap1 straight into Total, overwriting any earlier
    ''' value even when Cap1 is zero.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 71

        Try

            With mCONCEPTOS

                .Item("65C").Total = .Item("65C").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + exc.Message)
        End Try

    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 83
        Try

            With mCONCEPTOS

                .Item("65E").Total = .Item("65E").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " + exc.Message)
        End Try

    End Function


    ''' <summary>
    ''' Housing insurance for concept 66 is charged only when concept 56 already has a nonzero
    ''' total, so 56 must be computed before this method.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 74

        Dim oTRABAJADOR As CLS_TRABAJADORc, oPeriodo As CLS_PERIODO
        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS, SaldosAcumulados As CLS_COLLECTION_CONCEPTOS

        Try

            oTRABAJADOR = mTRABAJADOR
            oPeriodo = mPERIODO

            With mCONCEPTOS
                COL_CONCEPTOS = mCONCEPTOS
                SaldosAcumulados = mANUALES
                If .Item("56").Total <> 0 Then
                    ' Captured case: first nonzero of Cap1, Cap2, Cap3; if all are zero the final
                    ' Else copies Cap1, which sets Total to 0.
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        'Bimestral
                        If SaldosAcumulados.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' Uncaptured case, reached only while the bimonthly accumulation of 66
                            ' in mANUALES is below the policy amount. At the bimester end the
                            ' charge tops the accumulation up to the policy. Example: policy 300,
                            ' accumulated 100 gives 200.
                            If oPeriodo.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - SaldosAcumulados.Item("66").AcumuladoBimestral
                            ElseIf oPeriodo.IsBimestreInicio Then
                                ' At the bimester start the full policy amount is charged,
                                ' whatever has been accumulated.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                ' Any other period charges the same remaining difference as the
                                ' bimester end.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - SaldosAcumulados.Item("66").AcumuladoBimestral
                            End If
                        Else
                            ' Accumulation already at or above the policy amount means nothing
                            ' further is charged this period.
                            .Item("66").Total = 0
                        End If
                    End If

                Else
                    .Item("66").Total = 0
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + exc.Message)
        End Try

    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 88

        Try

            With mCONCEPTOS

                .Item("69").Total = .Item("69").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + exc.Message)
        End Try

    End Function


    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 78

        Try

            With mCONCEPTOS

                .Item("73").Total = .Item("73").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + exc.Message)
        End Try

    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 89
        Try

            With mCONCEPTOS

                .Item("85").Total = .Item("85").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + exc.Message)
        End Try

    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const Siguiente = 90
        Try

            With mCONCEPTOS

                .Item("86").Total = .Item("86").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + exc.Message)
        End Try

    End Function


    ''' <summary>
    ''' Overdraft concept 99 is never taken from capture: Cap1 is replaced by the value GetSobreGiro
    ''' returns for the worker's key, the period's current sequence and the period key, and Total
    ''' copies it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------------------
        'SOBREGIRO
        '-----------------------------------

        Const Siguiente = 1
        Dim ua#

        Try

            With mCONCEPTOS

                Dim TRABAJADOR As CLS_TRABAJADORc, oPERIODO As CLS_PERIODO

                TRABAJADOR = mTRABAJADOR
                oPERIODO = mPERIODO

                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, oPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With

        Catch exc As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + exc.Message)
        End Try

    End Function


    ''' <summary>
    ''' Moves the fractional part of net pay into concept AJUS so the paid amount is whole. Cash
    ''' workers ("EFECTIVO" after trim, any case) adjust TOTA; every other pay type adjusts CHEQ.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '--------------------------------------------
        'Deduccion del ajuste sobre ingresos efectivos
        'o cheques, dependiendo de la configuracion
        '--------------------------------------------
        Dim Redondeo%

        Const Siguiente = 99

        Try

            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' The worker's previous adjustment is added before truncation. Fix truncates
                    ' toward zero. Example: TOTA 1234.56 plus AJUSTE_anterior 0.30 is 1234.86,
                    ' Redondeo 1234, AJUS 0.86, TOTA 1234, and DEDU rises by 0.86. For a negative
                    ' sum such as -10.4, Redondeo is -10 and AJUS -0.4.
                    Redondeo = Fix(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - Redondeo
                    ' Redondeo is an Integer, so a sum outside the Integer range throws on this
                    ' conversion and is reported by the Catch before any total is changed.
                    .Item("TOTA").Total = Redondeo
                    .Item("DEDU").Total += .Item("AJUS").Total


                Else
                    ' Same steps applied to the check amount for non-cash workers.
                    Redondeo = Fix(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - Redondeo
                    .Item("CHEQ").Total = Redondeo
                    .Item("DEDU").Total += .Item("AJUS").Total

                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds net pay to a whole amount and records the difference in concept REDO, which is also
    ''' added to DEDU; cash workers round TOTA and all others CHEQ.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '--------------------------------------------------------------------------
        'Deduccion del redondeo del pago en efectivo( debe quedar = 0.00 o negativo)
        '--------------------------------------------------------------------------
        Dim RedondeoPositivo#
        Dim Redondeo#

        Const Siguiente = 999

        Try

            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with no mode rounds halves to even. Example: 100.30 gives 100 and
                    ' REDO 0.30; 100.70 gives 101 and REDO -0.30; 100.50 gives 100 and REDO 0.50.
                    RedondeoPositivo = Math.Round(.Item("TOTA").Total, 0)

                    Redondeo = .Item("TOTA").Total - RedondeoPositivo
                    ' Rounding the difference to cents removes floating-point residue from the
                    ' subtraction.
                    Redondeo = Math.Round(Redondeo, 2)


                    ' If AJUS has already made this same total whole, the round leaves it
                    ' unchanged and REDO comes out 0.
                    .Item("REDO").Total = Redondeo
                    .Item("TOTA").Total = RedondeoPositivo
                    .Item("DEDU").Total += .Item("REDO").Total

                Else
                    RedondeoPositivo = Math.Round(.Item("CHEQ").Total, 0)

                    Redondeo = .Item("CHEQ").Total - RedondeoPositivo
                    Redondeo = Math.Round(Redondeo, 2)


                    .Item("REDO").Total = Redondeo
                    .Item("CHEQ").Total = RedondeoPositivo
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for concept DIASF; a captured Cap1 is used as is, and
    ''' automatic counting happens only when gPARAMS02.PagoVigencia is "NO", otherwise the concept
    ''' is not touched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Fecha1 As Date, Fecha2 As Date, DiasFalta%

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc, COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS, oPeriodo As CLS_PERIODO
            Dim rows() As DataRow, condicion As String

            TRABAJADOR = mTRABAJADOR
            COL_CONCEPTOS = mCONCEPTOS
            oPeriodo = mPERIODO

            DiasFalta = 0


            With COL_CONCEPTOS

                ' Exit Function skips the counting, so a captured Cap1 always overrides the
                ' absence table.
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                    Exit Function
                End If


                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Cutoff type "A" takes the window from the period's cutoff dates; any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = oPeriodo.FechaCorteInicial
                        Fecha2 = oPeriodo.FechaCorteFinal
                    Else
                        Fecha1 = oPeriodo.FechaInicial
                        Fecha2 = oPeriodo.FechaFinal
                    End If

                    ' A last movement inside the window moves its start to that date. Example:
                    ' window 1 to 7 with a movement on the 4th counts absences from the 4th to the
                    ' 7th.
                    If (TRABAJADOR.FechaUltimoMov >= Fecha1) And (TRABAJADOR.FechaUltimoMov <= Fecha2) Then
                        Fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    condicion = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " +
                                "(fha194>='" + Format(Fecha1, "dd/MM/yyyy") + "' and fha194<='" + Format(Fecha2, "dd/MM/yyyy") + "')" +
                                " and (tipo ='F')"

                    ' Each matching row of type 'F' in gdtFALTAS counts as one day, so two rows on
                    ' the same date count twice.
                    rows = gdtFALTAS.Select(condicion)

                    DiasFalta = rows.Length

                    ' Payroll type "1" is capped at 6 days. Example: 8 matching rows give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                        DiasFalta = 6
                    End If


                    .Item("DIASF").Cap1 = DiasFalta
                    .Item("DIASF").Total = DiasFalta


                End If


            End With

        Catch exc As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + exc.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts paternity leave days for concept DPXP the same way as DIASF, but with no PagoVigencia
    ''' condition and no cap, reading rows of type 'PP' from gdtAUSENTISMOSc.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------
        'DIA DE PERMISO POR PATERNIDAD
        '---------------------------------------------
        Dim Fecha1 As Date, Fecha2 As Date, Dias%

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc, COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS, oPeriodo As CLS_PERIODO
            Dim rows() As DataRow, condicion As String

            TRABAJADOR = mTRABAJADOR
            COL_CONCEPTOS = mCONCEPTOS
            oPeriodo = mPERIODO

            Dias = 0


            With COL_CONCEPTOS

                ' As in DIASF, a captured Cap1 overrides the table count and returns early.
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                    Exit Function
                End If


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = oPeriodo.FechaCorteInicial
                    Fecha2 = oPeriodo.FechaCorteFinal
                Else
                    Fecha1 = oPeriodo.FechaInicial
                    Fecha2 = oPeriodo.FechaFinal
                End If

                ' The start of the window moves forward to a last movement that falls inside it,
                ' so leave before that date is not counted.
                If (TRABAJADOR.FechaUltimoMov >= Fecha1) And (TRABAJADOR.FechaUltimoMov <= Fecha2) Then
                    Fecha1 = TRABAJADOR.FechaUltimoMov
                End If

                condicion = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " +
                            "(fha194>='" + Format(Fecha1, "dd/MM/yyyy") + "' and fha194<='" + Format(Fecha2, "dd/MM/yyyy") + "')" +
                            " and (tipo ='PP')"

                rows = gdtAUSENTISMOSc.Select(condicion)

                ' The count is the number of matching rows, stored in both Cap1 and Total so later
                ' steps read the same figure.
                Dias = rows.Length


                .Item("DPXP").Cap1 = Dias
                .Item("DPXP").Total = Dias


            End With

        Catch exc As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + exc.Message)
        End Try

    End Function


End Class
