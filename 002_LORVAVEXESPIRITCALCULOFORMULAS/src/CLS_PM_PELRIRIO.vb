' Computes payroll concept amounts for one worker and one period. Each method finds its concept by
' code in the shared concept collection and takes either the hand-captured values (Cap1 as days or
' units, Cap2 or Cap3 as a fixed amount) or values derived from counter concepts such as DVIG,
' SEPD or the DIAS* codes. It then writes Total, Exento and Gravado back into that same
' collection. The collection is the only state the methods share, so call order matters:
' p_01_Sueldo assigns DNOM while p_02_SeptimoDia adds to it, and the absence methods read day
' counters that must already hold their totals. Rates come from the worker's daily wage and the
' global gPARAMS02 settings.
#Region "IMPORTACIONES"

Imports System.Data
Imports Core

#End Region

Partial Public Class CLS_PM_PELRIRIO

Implements I_FORMULARIO

#Region "DECLARACIONES LOCALES"

    Dim OPERACION As String

#End Region

#Region "CONCEPTOS ESTANDAR"
    'Listo Proyectado 
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String) 'Implements I_FORMULARIO.p_01_Sueldo


        ' Salary. With a capture, Cap1 is the number of days paid, so 7 days at a 300 daily wage
        ' gives 2100 and sets DNOM to 7. Cap2 is a fixed amount, used only when Cap1 is zero.
        ' Without a capture, the days come from DVIG, and the amount may instead come from the
        ' worker's wage-validity movements.
        Try

            With mTRABAJADOR

                With mPERIODO


                    ' Only the innermost With applies to the leading-dot calls, so every .Item
                    ' here refers to mCONCEPTOS; the worker and the period are named explicitly
                    ' where needed.
                    With mCONCEPTOS

                        If .Item("01").Capturado Then
                            ' DNOM is assigned here, not added to, so p_02_SeptimoDia has to run
                            ' after this method for its seventh-day days to remain counted in
                            ' DNOM.
                            If Not .Item("01").Cap1 = 0 Then

                                '<TOTALES>

                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                                '</TOTALES>

                            ElseIf Not .Item("01").Cap2 = 0 Then

                                .Item("01").Total = .Item("01").Cap2

                            Else

                                .Item("01").Total = 0

                            End If
                        Else

                            ' Either PagoVigencia setting loads Cap1 from the DVIG total, so on
                            ' this path the days paid equal that counter's value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            ' Loads the worker's basic kardex before the validity check below,
                            ' which decides whether the day-based amount is replaced.
                            mTRABAJADOR.LoadKardexBasico()

                            ' VB's And evaluates both sides, so the validation query runs even
                            ' when modo is not "N". The total comes from vig_sueldo_diario, filled
                            ' by the movement call just before it, only when mode is "N" and the
                            ' validation is true. Otherwise the total is SueldoDiario times Cap1.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If

                        End If

                        ' Salary carries no exemption, so the whole total becomes the taxable
                        ' part.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    End With

                End With

            End With

        Catch EX As Exception


            ' The error is shown and swallowed, and callers get no signal. Any values written
            ' before the failure remain in the collection, and the same handling appears in each
            ' method of this class.
            MessageBox.Show("p_01_SUELDO_ : " & EX.Message)

        End Try

    End Function


    'Listo
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables


        ' Assimilated fees. A capture sets Total from Cap1; otherwise the total already in the
        ' collection is kept unchanged.
        Try

            With mCONCEPTOS

                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                ' Accumulates into PGR1 with +=, and PGR1 is never reset in this method, so a
                ' second call in the same run adds the fee total again.
                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_01B_HonorariosAsimilables : " & EX.Message)

        End Try

    End Function


    'Listo
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02_SeptimoDia


        Try


            ' Seventh-day pay. Captured days in Cap1 are priced at the daily wage (1 × 300 = 300)
            ' and are also recorded in DNOM and SEPD. Cap2 is a fixed amount, used when Cap1 is
            ' zero.
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to DNOM rather than replacing it, so 7 salary days plus 1 gives 8.
                        ' This relies on p_01_Sueldo having set DNOM first.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2

                    Else
                        .Total = 0
                    End If
                Else

                    ' With PagoVigencia "NO", the days are read from SEPD's captured Cap1; any
                    ' other value reads SEPD's computed Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' On the derived path, the loaded days are priced at the daily wage, and DNOM
                    ' and SEPD are left untouched.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02_SeptimoDia : " & EX.Message)

        End Try

    End Function

    'Listo
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02A_FaltaInjust

        Try

            ' Unjustified absences are a deduction. Captured Cap1 days set the DIASF counter and
            ' give a negative amount, so 2 × 300 × -1 = -600. A captured Cap2 amount is used as
            ' entered and then forced negative.
            With mCONCEPTOS.Item("02A")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DIASF").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    ' Sign rule for the captured path: a positive Cap2 of 500 becomes -500, and a
                    ' negative value is left unchanged, so the user may enter the amount with
                    ' either sign.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else

                    'INC_1288
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    ' Without a capture, the days come from the DIASF counter, which must already
                    ' hold its total when this runs; zero days give a zero deduction.
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02A_FaltaInjust : " & EX.Message)

        End Try

    End Function

    'Listo
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02B_IncapEG

        Try

            ' Same pattern as p_02A_FaltaInjust, with DINCAP as the day counter. Captured days
            ' overwrite DINCAP, derived days read it, and captured totals are forced negative.
            With mCONCEPTOS.Item("02B")
                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else

                    '<TOTALES>
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02B_IncapEG : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Maternity deduction following the same pattern as p_02A_FaltaInjust, with DIASM as the day
    ''' counter. For example, 3 DIASM days at 300 give -900.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02C_IncapMaternidad


        Try

            With mCONCEPTOS.Item("02C")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else

                    '<DIAS>
                    .Cap1 = mCONCEPTOS("DIASM").Total

                    '<TOTAL>
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02C_IncapMaternidad : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIAST as the day counter. A captured Cap1 sets DIAST, and the
    ''' derived path reads DIAST to price negative days.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02D_IncapRT


        Try


            With mCONCEPTOS.Item("02D")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DIAST").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else

                    '<TOTALES>
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02D_IncapRT : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIASO as the day counter. A captured Cap2 of 200 ends as -200
    ''' after the sign rule.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02E_PermisoSolidario


        Try

            With mCONCEPTOS.Item("02E")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DIASO").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else

                    '<TOTALES>
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02E_PermisoSolidario : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same deduction pattern, with DIASP as the day counter. Captured days write DIASP, and
    ''' derived days read it.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02F_PermisoSSueldo


        Try

            With mCONCEPTOS.Item("02F")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>

                        mCONCEPTOS.Item("DIASP").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then

                        .Total = .Total * -1

                    End If

                Else

                    '<TOTALES>

                    .Cap1 = mCONCEPTOS("DIASP").Total

                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02F_PermisoSSueldo : " & EX.Message)

        End Try

    End Function

    'Listo
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02G_Retardos


        Try


            ' Late-arrival deduction in the same pattern, with DIASR as the counter. The counter
            ' holds days, so a value of 1 costs one full daily wage, -300 at 300.
            With mCONCEPTOS.Item("02G")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>

                        mCONCEPTOS.Item("DIASR").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then

                        .Total = .Total * -1

                    End If

                Else
                    '<TOTALES>

                    .Cap1 = mCONCEPTOS.Item("DIASR").Total

                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02G_Retardos : " & EX.Message)

        End Try

    End Function

    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02H_Suspendido


        Try


            ' Suspension deduction. Unlike the other absence methods here, it accepts a third
            ' captured amount, Cap3, used only when Cap1 and Cap2 are both zero.
            With mCONCEPTOS.Item("02H")

                If .Capturado Then

                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf Not .Cap2 = 0 Then

                        ' Captured amounts in Cap2 or Cap3 keep the sign they were entered with,
                        ' because this method applies no forced negative, so 500 stays 500.
                        .Total = .Cap2

                    ElseIf Not .Cap3 = 0 Then

                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If

                Else

                    '<TOTALES>
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total

                    ' Derived path: DIASS days times the daily wage, negated, so 3 × 300 gives
                    ' -900.
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02H_Suspendido : " & EX.Message)

        End Try

    End Function

    'Listo
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02I_PermisoCSueldo


        Try

            ' Paid-leave concept. The captured path mirrors the other absences, setting DIASC and
            ' forcing a negative total.
            With mCONCEPTOS.Item("02I")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DIASC").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else

                    '<TOTALES>
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ' On this derived path the product has no sign change, so 2 DIASC days at 300
                    ' give +600, whereas the captured path gives -600 for the same days.
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02I_PermisoCSueldo : " & EX.Message)

        End Try

    End Function

    'Listo
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02P_PermisoPaternidad


        Try

            ' Paternity leave is paid, not deducted. Captured or derived days times the daily wage
            ' stay positive (5 × 300 = 1500), DPXP holds the day count, and no sign correction is
            ' applied.
            With mCONCEPTOS.Item("02P")

                If .Capturado Then

                    If Not .Cap1 = 0 Then

                        '<TOTALES>
                        mCONCEPTOS.Item("DPXP").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        '</TOTALES>

                    ElseIf Not .Cap2 = 0 Then

                        .Total = .Cap2

                    Else
                        .Total = 0

                    End If

                Else

                    '<TOTALES>
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total

                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    '</TOTALES>

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_02P_PermisoPaternidad : " & EX.Message)

        End Try

    End Function
#End Region

#Region "CONCEPTOS PERCEPCION"


    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_03_Comisiones


        Try

            With mCONCEPTOS


                ' Commissions take a value only from a capture. Without one, whatever total the
                ' collection already holds is kept and treated as fully taxable.
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1

                End If

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch EX As Exception


            MessageBox.Show("p_03_COMISIONES_ : " & EX.Message)

        End Try

    End Function

    'Listo 19Mayo2020
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_04_CuartosExtras

        ' This table is replaced by the one the calculation routine returns, and it stays empty
        ' when the captured path is taken.
        Dim dtCuartosExtras As New DataTable

        Try

            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        Dim row As DataRow
                        Dim Monto As Double = 0
                        Dim Cuartos As Integer = 0

                        ' Resetting first means that, if the lookup below returns Nothing, the
                        ' concept ends at zero instead of keeping a previous total.
                        .Item("04").Total = 0

                        If .Item("04").Capturado Then

                            '<TOTALES>
                            If Not .Item("04").Cap1 = 0 Then

                                ' Cap1 is multiplied by the gPARAMS02.CuartosExtras rate, so 8 at
                                ' a rate of 50 gives 400. Cap2 is a fixed amount, used only when
                                ' Cap1 is zero.
                                .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras

                            ElseIf Not .Item("04").Cap2 = 0 Then

                                .Item("04").Total = .Item("04").Cap2

                            Else
                                .Item("04").Total = 0
                            End If
                            '</TOTALES>


                        Else

                            ' Delegates to CLS_CALCULO.CalculoCuartosExtras with the trimmed
                            ' company and worker keys, the period dates, the same rate and the
                            ' upper-cased form key; only the first returned row is read.
                            dtCuartosExtras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If Not dtCuartosExtras Is Nothing Then

                                If dtCuartosExtras.Rows.Count > 0 Then
                                    row = dtCuartosExtras.Rows(0)

                                    ' DBNull columns fall back to 0, and the count is converted to
                                    ' Integer. An empty but non-null table leaves both locals at
                                    ' 0, so Cap1 and Total are written as zero.
                                    Monto = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                                    Cuartos = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)

                                End If

                                '<CUARTOS>
                                .Item("04").Cap1 = Cuartos
                                '</CUARTOS>

                                '<TOTALES>
                                .Item("04").Total = Monto
                                '</TOTALES>

                            End If

                        End If

                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                    End With

                End With

            End With

        Catch EX As Exception

            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & EX.Message)

        End Try

    End Function

    'Listo
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_05_DiasPendientes


        Try

            ' Pending days come from three sources in priority order: a DPEND capture, then a 05
            ' capture, then a system calculation. Both totals are reset first, so a path that sets
            ' nothing yields zero.
            With mCONCEPTOS

                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Calculo mediante Captura
                If .Item("DPEND").Capturado Then

                    ' A DPEND capture with Cap1 equal to zero still takes precedence over a 05
                    ' capture, because the ElseIf is then skipped, and the result stays zero.
                    If Not .Item("DPEND").Cap1 = 0 Then

                        '<TOTALES>
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        '</TOTALES>

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                    'Calculo mediante total 
                ElseIf .Item("05").Capturado Then

                    ' Here Cap1 is an amount, not days, and it is copied straight into Total.
                    If Not .Item("05").Cap1 = 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                    'Calculo efectuado por el sistema
                Else
                    ' The system path applies only when the worker earned nothing in the previous
                    ' period and the last movement was "A" or "R". That movement must also be
                    ' dated inside the previous period; the days from it to the current period
                    ' start are then paid.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' DateDiff with DayOfYear counts calendar days. A movement on the 10th
                            ' with the period starting on the 16th gives 6 days, or 6 × 300 =
                            ' 1800. A movement after the period start gives a negative count,
                            ' which is clamped to 0 below.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If


                    End If

                End If

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & EX.Message)
        End Try
    End Function

    'Listo
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_06_RembolsoInfonavit

        Try

            With mCONCEPTOS


                ' Reimbursement is taken from a capture only. The whole total is recorded as
                ' exempt with nothing taxable, unlike every other concept in this class, which
                ' sets Exento to zero.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1

                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function


#End Region


End Class
