' Payroll concept routines that each take a worker, a period and the concept collection, and write
' their result into that collection's concept entries (Total, sometimes Cap1) instead of returning
' a value. The deduction routines mostly copy a hand-captured amount into Total, while d_99
' fetches its amount through CLS_CONCEPTO.GetSobreGiro. d_AJUS and d_REDO rewrite the net figure
' (TOTA or CHEQ) and DEDU in place, so they need those totals filled first and shift them again if
' run twice. The day-count routines count rows in shared in-memory DataTables over a date window
' picked by gPARAMS02 settings. Every routine catches its own exceptions and shows them in a
' message box, leaving whatever was written before the failure.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Nomina

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO


#Region "CONCEPTOS CONSUMOS"


    ''' <summary>
    ''' When concept 80 was captured by hand, Total takes the first captured value as is; when not
    ''' captured, Total is not touched, so it keeps whatever value it already held.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Like every routine here, the function has no return statement, so under Option
                ' Strict Off it returns Nothing; callers read the result from the concept entry.
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch exc As Exception
            ' The message starts with the routine name so the concept that failed can be
            ' identified; the exception is swallowed and execution continues with the caller.
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & exc.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-or-keep rule as concept 80: only a captured entry gets its Total
                ' replaced by Cap1.
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & exc.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 of zero still overwrites Total with zero, because only Capturado
                ' is checked, not the amount.
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & exc.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 into Total only for a captured entry; no limit or sign check is
                ' applied to the amount.
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & exc.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured amount passed through unchanged into Total.
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & exc.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The key here is the string "84A", so it is a separate entry from concept "84".
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & exc.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured amount for concept 69 becomes its Total; without capture Total keeps
                ' its previous value.
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & exc.Message)
        End Try
    End Function


    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Same pass-through of Cap1 for concept 73.
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & exc.Message)
        End Try
    End Function

    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Total is zeroed first so that an uncaptured entry, or one with both captures at
                ' zero, ends at 0 instead of keeping a stale amount, unlike the pass-through
                ' routines above.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' Cap1 is read as a number of hours, priced at one eighth of the daily salary
                    ' each; e.g. SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                    If .Item("77").Cap1 <> 0 Then .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    ' A nonzero Cap2 is a direct amount and overrides the hours price because it
                    ' is assigned last; e.g. Cap1 3 and Cap2 200 leave Total at 200.
                    If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & exc.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes Total for concept 85.
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & exc.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes Total for concept 86.
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & exc.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes Total for concept 87.
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & exc.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes Total for concept 90.
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & exc.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Works on entry "91", separate from concept 90 handled above.
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & exc.Message)
        End Try
    End Function


    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ua As Double

        Try
            With mCONCEPTOS
                ' Cap1 is always overwritten with the value looked up for the trimmed worker key,
                ' the period's current sequence and the period key, so any hand-captured amount
                ' for concept 99 is ignored.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                ' Total mirrors the fetched value, so Cap1 and Total stay equal for this concept.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves the fractional part of the net pay, plus the worker's carried AJUSTE_anterior, out of
    ''' the net figure into the AJUS concept and adds it to DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim aju As Integer
                ' Cash pay adjusts TOTA; any other pay type adjusts CHEQ instead. UCase and Trim
                ' make the comparison ignore case and surrounding spaces.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                    ' Decimal.Truncate drops the fraction toward zero. E.g. TOTA 1234.56 with
                    ' AJUSTE_anterior 0.30 gives 1234.86, so aju = 1234, AJUS = 0.86, TOTA = 1234
                    ' and DEDU grows by 0.86; a negative sum such as -5.7 gives aju -5 and AJUS
                    ' -0.7.
                    aju = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' AJUS is recomputed from the original TOTA, before it is overwritten on the
                    ' next line, so this order must stay.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - aju
                    .Item("TOTA").Total = aju
                    ' DEDU grows by exactly the amount TOTA lost. If aju exceeds the Integer
                    ' range, the conversion throws before any total is changed, and the catch
                    ' reports it.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    aju = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' Same split for non-cash pay, applied to CHEQ: the whole part stays in CHEQ
                    ' and the remainder goes to AJUS and DEDU.
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - aju
                    .Item("CHEQ").Total = aju
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds cash net pay to a whole unit and books the difference in REDO and DEDU; non-cash
    ''' workers are skipped, so their REDO is left as it was.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    Dim redo As Double
                    Dim red2 As Double
                    ' Math.Round on a Double with 0 decimals rounds halves to even: 1234.5 becomes
                    ' 1234 and 1235.5 becomes 1236. If d_AJUS already ran for this worker, TOTA is
                    ' already whole and REDO comes out 0.
                    red2 = Math.Round(.Item("TOTA").Total, 0)
                    redo = .Item("TOTA").Total - red2
                    ' Rounding the difference to 2 decimals removes floating-point residue. E.g.
                    ' TOTA 1234.67 gives red2 1235, redo -0.33, so TOTA becomes 1235 and DEDU
                    ' drops by 0.33.
                    redo = Math.Round(redo, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = red2
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & exc.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Counts unjustified-absence records for the worker in the period's window and stores the
    ''' count as DIASF days; a captured value wins, and with PagoVigencia other than "NO" nothing is
    ''' written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside the innermost With, member access such as .FechaInicial resolves
                    ' against mPERIODO; the concept and worker are referenced by name.
                    With mPERIODO
                        Dim FECHA_INICIAL As Date
                        Dim FECHA_FINAL As Date
                        Dim cantidad As Integer = 0
                        ' A hand-captured entry bypasses the table count entirely, and Cap1 is
                        ' kept as entered.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteAusentismo "A" counts over the period's cut-off dates;
                                ' any other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHA_INICIAL = .FechaCorteInicial
                                    FECHA_FINAL = .FechaCorteFinal
                                Else
                                    FECHA_INICIAL = .FechaInicial
                                    FECHA_FINAL = .FechaFinal
                                End If

                                ' If the worker's last movement date falls inside the window,
                                ' counting starts on that date. E.g. window 01/03 to 15/03 with
                                ' FechaUltimoMov 10/03 counts 10/03 to 15/03 only.
                                If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                                    FECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If


                                ' Selects rows for this worker with fha194 between the two dates
                                ' inclusive and tipo 'F'; the dates are written as dd/MM/yyyy
                                ' strings inside the filter expression.
                                Dim str_Filtrar As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                            "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                        "fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                                                                        "(tipo ='F')"

                                Dim dr() = MOD_TABLAS.gdtFALTAS.Select(str_Filtrar)

                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice and no rows give 0.
                                cantidad = dr.Length
                                ' For payroll type "1" the count is capped at 6, e.g. 8 rows
                                ' become 6; other payroll types are not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                                ' The count goes into Cap1 as well as Total, so later reads of
                                ' Cap1 see the computed days and not a capture.
                                mCONCEPTOS.Item("DIASF").Cap1 = cantidad
                                mCONCEPTOS.Item("DIASF").Total = cantidad
                            End If
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity-leave rows (tipo 'PP') from gdtAUSENTISMOSc. Unlike the other day counters,
    ''' it does not check PagoVigencia, and its count is never capped at 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FECHA_INICIAL As Date
                        Dim FECHA_FINAL As Date
                        Dim cantidad As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The window follows TipoCorteAusentismo just like DIASF: "A" means
                            ' cut-off dates, anything else means period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FECHA_INICIAL = .FechaCorteInicial
                                FECHA_FINAL = .FechaCorteFinal
                            Else
                                FECHA_INICIAL = .FechaInicial
                                FECHA_FINAL = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                                FECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim str_Filtrar As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                        "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                    "fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                                                                    "(tipo ='PP')"

                            Dim dr() = MOD_TABLAS.gdtAUSENTISMOSc.Select(str_Filtrar)

                            ' With no cap, every matching row in the window adds a day to DPXP.
                            cantidad = dr.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = cantidad
                            mCONCEPTOS.Item("DPXP").Total = cantidad
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows with tipo 'I' and clasificacion 'E' from gdtINCAPACIDADES, whose
    ''' columns are CLAVE_TRABAJADOR and FECHA rather than the cve146/fha194 names used for
    ''' absences.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FECHA_INICIAL As Date
                        Dim FECHA_FINAL As Date
                        Dim cantidad As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Incapacity counters choose their window with
                                ' TipoCorteIncapacidades, not with the absence setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHA_INICIAL = .FechaCorteInicial
                                    FECHA_FINAL = .FechaCorteFinal
                                Else
                                    FECHA_INICIAL = .FechaInicial
                                    FECHA_FINAL = .FechaFinal
                                End If

                                ' Starts the window at the last movement date when that date lies
                                ' inside it, as in the absence counters.
                                If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                                    FECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If


                                Dim str_Filtrar As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                            "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                        "FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                                                                        "(tipo ='I') and (clasificacion = 'E')"

                                Dim dr() = MOD_TABLAS.gdtINCAPACIDADES.Select(str_Filtrar)

                                cantidad = dr.Length
                                ' Payroll type "1" caps this count at 6 days; the capped value is
                                ' what both Cap1 and Total receive.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                                mCONCEPTOS.Item("DINCAP").Cap1 = cantidad
                                mCONCEPTOS.Item("DINCAP").Total = cantidad
                            End If
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same count as DINCAP but for clasificacion 'M', stored in DIASM; without capture and with
    ''' PagoVigencia other than "NO", the entry is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FECHA_INICIAL As Date
                        Dim FECHA_FINAL As Date
                        Dim cantidad As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHA_INICIAL = .FechaCorteInicial
                                    FECHA_FINAL = .FechaCorteFinal
                                Else
                                    FECHA_INICIAL = .FechaInicial
                                    FECHA_FINAL = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                                    FECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If


                                ' Only rows with tipo 'I' and clasificacion 'M' in the inclusive
                                ' date range are selected.
                                Dim str_Filtrar As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                            "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                        "FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                                                                        "(tipo ='I') and (clasificacion = 'M')"

                                Dim dr() = MOD_TABLAS.gdtINCAPACIDADES.Select(str_Filtrar)

                                cantidad = dr.Length
                                ' Payroll type "1" again limits the count to 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                                mCONCEPTOS.Item("DIASM").Cap1 = cantidad
                                mCONCEPTOS.Item("DIASM").Total = cantidad
                            End If
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same incapacity count for clasificacion 'T', stored in DIAST, with the same capture, window
    ''' and cap rules as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FECHA_INICIAL As Date
                        Dim FECHA_FINAL As Date
                        Dim cantidad As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHA_INICIAL = .FechaCorteInicial
                                    FECHA_FINAL = .FechaCorteFinal
                                Else
                                    FECHA_INICIAL = .FechaInicial
                                    FECHA_FINAL = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                                    FECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If


                                ' Filter differs from DIASM only in clasificacion 'T'.
                                Dim str_Filtrar As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                                            "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                        "FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                                                                        "(tipo ='I') and (clasificacion = 'T')"

                                Dim dr() = MOD_TABLAS.gdtINCAPACIDADES.Select(str_Filtrar)

                                cantidad = dr.Length
                                ' Capped at 6 for payroll type "1"; the result is written to both
                                ' Cap1 and Total.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                                mCONCEPTOS.Item("DIAST").Cap1 = cantidad
                                mCONCEPTOS.Item("DIAST").Total = cantidad
                            End If
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & exc.Message)
        End Try
    End Function


End Class
