' Payroll concept formulas for one worker and one period. Every method receives the worker, the
' period and the concept collection, and writes its results into concept items looked up by code,
' mainly their Total and sometimes Cap1. Most deductions only pass a captured amount (Cap1) into
' Total. A few compute values instead: from the worker's salary, company and type, from an
' overdraft lookup, or by counting absence and incapacity rows in global DataTables over a date
' range. Several methods read totals that other formulas produce (DNOM, TOTA, DEDU), so those must
' already be computed when they run. Each method catches its own exceptions and shows them in a
' MessageBox, which leaves earlier writes in place; since none has a Return statement, each yields
' Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    ''' <summary>
    ''' Music union dues under concept 77. A captured value wins. Otherwise only worker types
    ''' starting with "SM" get an amount, chosen by company key, and any other type or company
    ''' leaves Total as it was. d_77_HrsNoLaboradas_ also writes code "77", so if both run in one
    ''' calculation the later call decides Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_77_CUOTA_SINDICAL_MUSICOS_
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The captured check comes first, so a captured amount is used even for
                    ' workers whose type does not start with "SM".
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Inside With mTRABAJADOR the leading dots read worker fields. Mid with
                        ' start 1 and length 2 takes at most the first two characters, so a
                        ' shorter type simply fails the comparison instead of throwing.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then

                            ' Company keys are trimmed before comparing, so a padded key such as
                            ' "001 " still matches.
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of the daily salary for each unit in DNOM's Total,
                                ' which must be computed before this runs. For example,
                                ' SueldoDiario 400 and DNOM 7 give 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company "004" gets a flat 284 regardless of salary or DNOM.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through deduction: when the concept is flagged as captured, its Cap1 becomes Total.
    ''' When it is not, nothing is written, so Total keeps whatever the collection already held
    ''' rather than being reset to zero. The worker and period arguments are not read. The other
    ''' methods here that only test Capturado and copy Cap1 apply the same rule, each to its own
    ''' concept code.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_78_ESTACIONAMIENTO_
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_78A_PAGO_BOLETOS_AVION_
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_79_AGUINALDO_SINDICATO_
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_80_AYUDA_PRO_FAMILIAR_
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_81_MULTA_SINDICAL_
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_82_GASTOS_MEDICOS_MENORES_
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_83_GASTOS_MEDICOS_MAYORES_
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_84_DUPLICADO_GAFETE_
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function


    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_84A_LITE_SUPPORT_
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_69_NotasConsumo_
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_73_CuotaEMME_
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hours-not-worked deduction, also under code "77". Total is zeroed first, so unlike the
    ''' pass-through concepts an uncaptured concept ends at 0. A captured one with both Cap1 and
    ''' Cap2 at 0 also ends at 0.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_77_HrsNoLaboradas_
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is read as hours, priced at one eighth of the daily salary.
                            ' SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is taken as a ready amount and overrides the hour-based
                        ' result because it is tested second. With Cap1 3 and Cap2 200, Total ends
                        ' at 200.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function


    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_85_ReposicionTarjetaVales_
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_86_ReposicionTarjetaNomina_
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_87_FONDO_FIJO_
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_90_DESC_ANTICIPO_NOMINA_
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_91_DESC_ANTICIPO_NOMINA_
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overdraft deduction that never honours a captured value: Cap1 is overwritten on every run
    ''' with the amount returned by CLS_CONCEPTO.GetSobreGiro, then copied to Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_99_SobreGiro_
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The innermost With is mPERIODO, so .SecuenciaActual() and .Clave() are
                        ' the period's sequence and key. The worker key is named explicitly and
                        ' trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), .SecuenciaActual(), .Clave())
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

#Region "Redondeos"
    ''' <summary>
    ''' Cash rounding for workers whose TipoPago is "EFECTIVO", compared case-insensitively after
    ''' trimming. TOTA is rounded to a whole unit, the difference is stored in REDO, and that
    ''' difference is added to DEDU. TOTA and DEDU must be final before this runs. Other payment
    ''' types leave all three concepts untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.d_REDO_REDONDEO_
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode argument rounds halves to the nearest even number,
                    ' so 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim Entero As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim Redondeo As Double = .Item("TOTA").Total - Entero
                    ' The difference (TOTA minus the rounded value) is rounded to cents to drop
                    ' floating-point residue. TOTA 1234.56 gives Entero 1235 and REDO -0.44; TOTA
                    ' 1234.30 gives Entero 1234 and REDO 0.30.
                    Redondeo = Math.Round(Redondeo, 2)
                    .Item("REDO").Total = Redondeo
                    .Item("TOTA").Total = Entero
                    ' DEDU moves by the same REDO amount just stored, so in the first example it
                    ' falls by 0.44. A second call in the same calculation finds TOTA already
                    ' whole, sets REDO to 0 and leaves DEDU where the first call put it.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Conceptos de Configuracion del Trabajador"
    ''' <summary>
    ''' DAGU's Total is set only from capture: Cap1 becomes Total when captured, and nothing is
    ''' written otherwise. Only the concept collection is read.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.c_DAGU_DIAS_AGUINALDO_
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPTU follows the same capture-only rule as DAGU; no day count is derived here.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.c_DPTU_DIAS_PTU_
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Ausentismos"
    ''' <summary>
    ''' Retorna el numero de dias faltados por el trabajador 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.c_DIASF_DiasFaltaInjustificada
        ' A captured Cap1 wins. Otherwise DIASF is derived only when gPARAMS02.PagoVigencia is
        ' "NO"; under any other setting nothing is written and Total keeps its earlier value. The
        ' derived count is the number of matching gdtFALTAS rows, one row per day, stored in both
        ' Cap1 and Total.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            '--> Concepto capturado
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            '--> Verifica si aplica procesal el pago por vigencias
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lstrWHERE As String
                                Dim rsROWS() As DataRow
                                Dim lFechaFINI As Date, lFechaFFIN As Date

                                '--> Determinacion de rango de fechas
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ' Because the innermost With is mPERIODO, these dotted dates
                                    ' belong to the period. The cut-off dates are used when
                                    ' TipoCorteAusentismo is "A", and the period's own dates
                                    ' otherwise.
                                    lFechaFINI = .FechaCorteInicial : lFechaFFIN = .FechaCorteFinal
                                Else
                                    lFechaFINI = .FechaInicial : lFechaFFIN = .FechaFinal
                                End If

                                '--> Determinacion de fecha dentro del periodo de calculo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaFINI And mTRABAJADOR.FechaUltimoMov <= lFechaFFIN Then
                                    ' When the worker's last movement falls inside the range, the
                                    ' start moves up to it, so absences before that movement are
                                    ' not counted. A movement outside the range leaves the range
                                    ' unchanged. Example: a range of 01/03–15/03 with the last
                                    ' movement on 10/03 counts only 10/03–15/03.
                                    lFechaFINI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches the worker key in cve146, the date in fha194
                                ' between both ends inclusive, and tipo "F". The dates are written
                                ' as dd/MM/yyyy literals inside the DataTable.Select expression.
                                lstrWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and " & _
                                            "(fha194>='" & Format(lFechaFINI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFFIN, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='" & "F" & "')"
                                rsROWS = gdtFALTAS.Select(lstrWHERE)
                                dias = rsROWS.Length
                                'Si el tipo de nomina es 1, los dias no pueden pasar de seis
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then dias = 6
                                ' The count is written to Cap1 as well as Total. For example, 8
                                ' matching rows under nomina type "1" store 6 in both; any other
                                ' type stores 8.
                                mCONCEPTOS.Item("DIASF").Cap1 = dias
                                mCONCEPTOS.Item("DIASF").Total = dias
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPXP uses the same capture rule and date-range logic as DIASF, with three differences. It
    ''' runs regardless of PagoVigencia, reads gdtAUSENTISMOSc rows with tipo "PP", and applies no
    ''' cap to the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.c_DPXP_DiasPermisoPaternidad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            '--> Concepto capturado
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim lstrWHERE As String
                            Dim rsROWS() As DataRow
                            Dim lFechaFINI As Date, lFechaFFIN As Date

                            '--> Determinacion de rango de fechas
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFechaFINI = .FechaCorteInicial : lFechaFFIN = .FechaCorteFinal
                            Else
                                lFechaFINI = .FechaInicial : lFechaFFIN = .FechaFinal
                            End If

                            '--> Determinacion de fecha dentro del periodo de calculo
                            If mTRABAJADOR.FechaUltimoMov >= lFechaFINI And mTRABAJADOR.FechaUltimoMov <= lFechaFFIN Then
                                lFechaFINI = mTRABAJADOR.FechaUltimoMov
                            End If

                            lstrWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and " & _
                                        "(fha194>='" & Format(lFechaFINI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFFIN, "dd/MM/yyyy") & "') and " & _
                                        "(tipo ='" & "PP" & "')"
                            ' Each matching row counts as one day. With no rows the result is 0,
                            ' which still overwrites both Cap1 and Total.
                            rsROWS = gdtAUSENTISMOSc.Select(lstrWHERE)
                            dias = rsROWS.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = dias
                            mCONCEPTOS.Item("DPXP").Total = dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise, when PagoVigencia is "NO", DINCAP counts gdtINCAPACIDADES
    ''' rows for the worker in the range with tipo "I" and clasificacion "E", then caps the count by
    ''' category. The dates are chosen by TipoCorteIncapacidades rather than by the absence cut-off
    ''' setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.c_DINCAP_DiasIncapacidadEG
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            'Verifica si aplica procesal el pago por vigencias
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lstrWHERE As String
                                Dim rsROWS() As DataRow
                                Dim lFechaFINI As Date, lFechaFFIN As Date

                                '--> Determinacion de rango de fechas
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFechaFINI = .FechaCorteInicial : lFechaFFIN = .FechaCorteFinal
                                Else
                                    lFechaFINI = .FechaInicial : lFechaFFIN = .FechaFinal
                                End If

                                '--> Determinacion de fecha dentro del periodo de calculo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaFINI And mTRABAJADOR.FechaUltimoMov <= lFechaFFIN Then
                                    ' Same start shift as in DIASF: incapacity rows dated before a
                                    ' last movement that falls inside the range are excluded.
                                    lFechaFINI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This table is filtered on CLAVE_TRABAJADOR and FECHA rather than
                                ' cve146 and fha194, so the same date range is applied to
                                ' different columns.
                                lstrWHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and " & _
                                            "(FECHA>='" & Format(lFechaFINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFFIN, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='" & "I" & "') and " & _
                                            "(clasificacion = '" & "E" & "')"
                                rsROWS = gdtINCAPACIDADES.Select(lstrWHERE)
                                dias = rsROWS.Length
                                'Ajuste para los dias de incapacidad


                                If Mid(.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6
                                ' .Categoria binds to the innermost With, mPERIODO, while
                                ' CategoriaFactor is read from the worker. First letter "S" caps
                                ' the count at 6. First letter "Q" caps it at 15 only when the
                                ' worker's factor is "C" and gPARAMS02.PagoConfianza is True.
                                ' Example: 20 rows for a "Q" category with factor "C" and
                                ' PagoConfianza True give 15; with PagoConfianza False they stay
                                ' 20.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And dias > 15 Then dias = 15


                                ' The capped count, not the raw row count, goes into both Cap1 and
                                ' Total.
                                mCONCEPTOS.Item("DINCAP").Cap1 = dias
                                mCONCEPTOS.Item("DINCAP").Total = dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DIASM is identical to DINCAP except that rows must have clasificacion "M". The same category
    ''' caps of 6 and 15 therefore apply to these days too.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements CALCULO.I_FORMULARIO.c_DIASM_DiasIncapacidadMaternidad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            'Verifica si aplica procesal el pago por vigencias
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lstrWHERE As String
                                Dim rsROWS() As DataRow
                                Dim lFechaFINI As Date, lFechaFFIN As Date

                                '--> Determinacion de rango de fechas
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFechaFINI = .FechaCorteInicial : lFechaFFIN = .FechaCorteFinal
                                Else
                                    lFechaFINI = .FechaInicial : lFechaFFIN = .FechaFinal
                                End If

                                '--> Determinacion de fecha dentro del periodo de calculo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaFINI And mTRABAJADOR.FechaUltimoMov <= lFechaFFIN Then
                                    lFechaFINI = mTRABAJADOR.FechaUltimoMov
                                End If

                                lstrWHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and " & _
                                            "(FECHA>='" & Format(lFechaFINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFFIN, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='" & "I" & "') and " & _
                                            "(clasificacion = '" & "M" & "')"
                                ' This reads the same gdtINCAPACIDADES table as DINCAP. Because
                                ' the clasificacion values differ, a row is counted by at most one
                                ' of the two methods.
                                rsROWS = gdtINCAPACIDADES.Select(lstrWHERE)
                                dias = rsROWS.Length
                                'Ajuste para los dias de incapacidad


                                If Mid(.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6
                                ' As in DINCAP, Categoria comes from the period and
                                ' CategoriaFactor from the worker, so both must be set for the
                                ' 15-day cap to apply.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And dias > 15 Then dias = 15


                                ' When no cap applies, the stored value equals the raw number of
                                ' matching rows, including 0.
                                mCONCEPTOS.Item("DIASM").Cap1 = dias
                                mCONCEPTOS.Item("DIASM").Total = dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
#End Region
End Class
