' Computes payroll concept values: each method takes a worker, a period and the shared concept
' collection, and writes its result into one concept's Total, and sometimes its Cap1. Most
' deduction methods copy the captured amount Cap1 into Total only when the concept is marked
' Capturado. The hours, overdraft and rounding methods derive their amounts from the worker's
' daily salary, from a lookup on CLS_CONCEPTO, or from the TOTA and DEDU totals. The day-count
' methods count rows for the worker in global tables from MOD_TABLAS, inside a date window chosen
' by gPARAMS02 settings, and then cap the count by payroll type or period category. The rounding
' method reads TOTA's Total as it stands, so its result depends on TOTA having been filled before
' it runs.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROC_LORVAVEX
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO


#Region "En Especie"


    ''' <summary>
    ''' Copies a captured amount straight into concept 80: when Capturado is set, Total becomes Cap1
    ''' unchanged, so a Cap1 of 250.00 gives a Total of 250.00, and the worker and period arguments
    ''' are not read. The Function has no As clause and no Return, so it yields Nothing and its only
    ''' effect is the write into mCONCEPTOS.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total is left exactly as it was on entry and
                ' is not reset to zero, unlike the hours concept 77 further down.
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            ' Any exception raised in the body is shown to the user with the method name and then
            ' swallowed, so the caller goes on to its next step with concept 80 as it was.
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same captured-copy rule as concept 80, applied to key 81.
    ''' </summary>
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 82: the input in Cap1 passes to Total with no scaling or cap.
    ''' </summary>
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 83, independent of key 82: neither method reads the other's
    ''' values.
    ''' </summary>
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 84.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The key here is the string 84A, which is a separate entry from 84, so both can hold amounts
    ''' for the same worker.
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 69.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 73.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " H I D D E N "

    ''' <summary>
    ''' Turns captured hours into an amount. The daily salary divided by 8 gives an hourly rate,
    ''' which is multiplied by the hours in Cap1. A nonzero Cap2 is taken as a fixed amount and
    ''' replaces that result.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is reset first, so an uncaptured concept, or one with both inputs zero,
                ' ends with a Total of 0 rather than a value left from before the call.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' The expression is evaluated left to right with floating division:
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150. A negative Cap1 yields a
                    ' negative amount, since only zero is skipped.
                    If .Item("77").Cap1 <> 0 Then .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    ' This line is checked after the hours line, so Cap2 wins when both inputs are
                    ' set: Cap1 3 with Cap2 200 leaves Total at 200, not 150.
                    If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2
                End If
            End With
        Catch ex As Exception
            ' An error here can come after the reset to 0, in which case concept 77 is left at 0
            ' rather than at its value on entry.
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Captured-copy rule for key 85.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 87.
    ''' </summary>
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for key 90.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares its descriptive suffix with the method above, but reads and writes key 91, so the two
    ''' entries stay separate.
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the captured-copy methods, this one ignores Capturado. It always overwrites concept
    ''' 99 with the value looked up for the worker, the period's current sequence and the period
    ''' key.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dblSobreGiro As Double
                ' The worker key is trimmed before the lookup, so trailing spaces in Clave do not
                ' change which value is found.
                dblSobreGiro = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                ' Cap1 is set as well as Total, so both hold the same looked-up figure after the
                ' call.
                .Item("99").Cap1 = dblSobreGiro
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

#Region " Redondeo de Pagos efectivos para entregar  billetes  sin Centavos "

    ''' <summary>
    ''' Rounds a cash worker's TOTA to a whole unit, records the difference as concept REDO and adds
    ''' that difference to DEDU. Workers with any other TipoPago are left untouched.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison is case-insensitive and ignores surrounding spaces, so both
                ' efectivo and ' Efectivo ' match.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim dblCantRedondeada As Double
                    Dim dblRedondeo As Double
                    ' Math.Round with no mode argument uses banker's rounding: 1234.5 goes to 1234
                    ' and 1235.5 goes to 1236, while 1234.56 goes to 1235.
                    dblCantRedondeada = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is original minus rounded. It is negative when rounding up
                    ' (1234.56 - 1235 = -0.44) and positive when rounding down (1234.40 - 1234 =
                    ' 0.40).
                    dblRedondeo = .Item("TOTA").Total - dblCantRedondeada
                    ' Rounding to cents strips the binary residue the subtraction can leave, such
                    ' as -0.4399999 in place of -0.44.
                    dblRedondeo = Math.Round(dblRedondeo, 2)
                    .Item("REDO").Total = dblRedondeo
                    ' TOTA is overwritten only after the difference has been taken from its old
                    ' value. Swapping these two steps would make the difference always zero.
                    .Item("TOTA").Total = dblCantRedondeada
                    ' The signed difference is added, so a REDO of -0.44 lowers DEDU by 0.44 while
                    ' TOTA rose by 0.44. A second call finds TOTA already whole, writes REDO as 0
                    ' and adds 0, while DEDU still holds the first adjustment.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Captured-copy rule for DAGU: Total takes Cap1 only when the concept is captured, and nothing
    ''' outside the concept collection is read.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for DPTU; an uncaptured DPTU keeps its prior Total.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

#Region " D I A S "

    ''' <summary>
    ''' Counts rows of type F in gdtFALTAS for the worker inside a date window and stores the count
    ''' in DIASF. A captured value takes priority. When PagoVigencia holds anything other than NO,
    ''' an uncaptured DIASF is left as it was. Overridable, so a derived class may replace the whole
    ''' rule.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim row As DataRow()
                        Dim strCondicion As String
                        Dim CANTIDAD_DIAS_DOBLE As Integer
                        Dim FECHAINI As DateTime
                        Dim FECHAFIN As DateTime
                        CANTIDAD_DIAS_DOBLE = 0
                        ' A captured value is copied as it is and skips the table count entirely,
                        ' including the cap of 6 below.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The string comparison is exact and case-sensitive, so 'no' or 'NO '
                            ' does not trigger the count.
                            If gPARAMS02.PagoVigencia = "NO" Then  'Pago Vigencia: "SI" Si se paga y "NO" No se paga
                                ' With TipoCorteAusentismo A the window is the period's cut-off
                                ' dates; any other value uses the period's own start and end. The
                                ' bare-dot members resolve to mPERIODO, the innermost With.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                ' A last movement date inside the window moves the start forward
                                ' to that date, so earlier rows are not counted; a date outside
                                ' the window leaves the start unchanged. Example: a window of
                                ' 01/03 to 15/03 with FechaUltimoMov 10/03 counts only 10/03 to
                                ' 15/03.
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                                    FECHAINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter is built by string concatenation on the trimmed
                                ' worker key, with the dates written as dd/MM/yyyy literals and
                                ' both ends of the range inclusive.
                                strCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " 'Clave del Trabajador
                                strCondicion = strCondicion & "(fha194>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and " 'Del - Al
                                strCondicion = strCondicion & "(tipo ='F')" 'Tipo de Ausentismo
                                row = MOD_TABLAS.gdtFALTAS.Select(strCondicion)
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice. No rows gives 0, and that 0 is still written
                                ' below.
                                CANTIDAD_DIAS_DOBLE = row.Length()
                                ' For ClaveTipoNomina 1 the count is capped at 6: 8 matching rows
                                ' store 6, and 5 rows store 5. Other ClaveTipoNomina values are
                                ' not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And CANTIDAD_DIAS_DOBLE > 6 Then
                                    CANTIDAD_DIAS_DOBLE = 6
                                End If
                                ' Cap1 and Total both receive the count, so later reads of either
                                ' give the same figure.
                                mCONCEPTOS.Item("DIASF").Cap1 = CANTIDAD_DIAS_DOBLE
                                mCONCEPTOS.Item("DIASF").Total = CANTIDAD_DIAS_DOBLE
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' An error, such as Select rejecting the filter expression, is shown and swallowed.
            ' DIASF then keeps whatever it held before the failing step.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type PP in gdtAUSENTISMOSc for the worker and writes the count to DPXP.
    ''' Unlike the other day counts here, it runs whatever PagoVigencia holds and applies no upper
    ''' cap.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim row As DataRow()
                        Dim strCondicion As String
                        Dim CANTIDAD_DIAS_DOBLE As Integer
                        Dim FECHAINI As DateTime
                        Dim FECHAFIN As DateTime
                        CANTIDAD_DIAS_DOBLE = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The window is chosen from TipoCorteAusentismo exactly as in DIASF,
                            ' including the later move of the start to the last movement date.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FECHAINI = .FechaCorteInicial
                                FECHAFIN = .FechaCorteFinal
                            Else
                                FECHAINI = .FechaInicial
                                FECHAFIN = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                                FECHAINI = mTRABAJADOR.FechaUltimoMov
                            End If
                            strCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " 'Clave del Trabajador
                            strCondicion = strCondicion & "(fha194>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and " 'Del - Al
                            strCondicion = strCondicion & "(tipo ='PP')" 'Tipo de Ausentismo
                            ' Reads gdtAUSENTISMOSc rather than gdtFALTAS, though it filters on
                            ' the same cve146, fha194 and tipo columns.
                            row = MOD_TABLAS.gdtAUSENTISMOSc.Select(strCondicion)
                            CANTIDAD_DIAS_DOBLE = row.Length()
                            mCONCEPTOS.Item("DPXP").Cap1 = CANTIDAD_DIAS_DOBLE
                            mCONCEPTOS.Item("DPXP").Total = CANTIDAD_DIAS_DOBLE
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim row As DataRow()
                        Dim strCondicion As String
                        Dim CANTIDAD_DIAS_DOBLE As Integer
                        Dim FECHAINI As DateTime
                        Dim FECHAFIN As DateTime
                        CANTIDAD_DIAS_DOBLE = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then  'Pago Vigencia: "SI" Si se paga y "NO" No se paga
                                ' Incapacity counts pick their window from TipoCorteIncapacidades,
                                ' not from the absence setting used by DIASF and DPXP.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                                    FECHAINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table is filtered on CLAVE_TRABAJADOR and FECHA instead of
                                ' cve146 and fha194. The start has already been moved up to the
                                ' last movement date when that date falls inside the window.
                                strCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " 'Clave del Trabajador
                                strCondicion = strCondicion & "(FECHA>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and " 'Del - Al
                                strCondicion = strCondicion & "(tipo ='I') and (clasificacion = 'E')" 'Tipo de Incapacidad
                                row = MOD_TABLAS.gdtINCAPACIDADES.Select(strCondicion)
                                CANTIDAD_DIAS_DOBLE = row.Length()
                                ' Mid takes the first character of Categoria. A category starting
                                ' with S caps the count at 6, so 9 rows store 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And CANTIDAD_DIAS_DOBLE > 6 Then
                                    CANTIDAD_DIAS_DOBLE = 6
                                End If
                                ' The cap of 15 needs all three conditions: a category starting
                                ' with Q, CategoriaFactor C, and PagoConfianza true. Otherwise, as
                                ' for any other category, the full row count stands, so 18 rows
                                ' store 18. The S and Q tests cannot both hold, so at most one cap
                                ' applies.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If CANTIDAD_DIAS_DOBLE > 15 Then
                                        CANTIDAD_DIAS_DOBLE = 15
                                    End If
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = CANTIDAD_DIAS_DOBLE
                                mCONCEPTOS.Item("DINCAP").Total = CANTIDAD_DIAS_DOBLE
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
    ''' Same window, count and caps as DINCAP, for rows with clasificacion M, written to DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim row As DataRow()
                        Dim strCondicion As String
                        Dim CANTIDAD_DIAS_DOBLE As Integer
                        Dim FECHAINI As DateTime
                        Dim FECHAFIN As DateTime
                        CANTIDAD_DIAS_DOBLE = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then  'Pago Vigencia: "SI" Si se paga y "NO" No se paga
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                                    FECHAINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                strCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " 'Clave del Trabajador
                                strCondicion = strCondicion & "(FECHA>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and " 'Del - Al
                                strCondicion = strCondicion & "(tipo ='I') and (clasificacion = 'M')" 'Tipo de Incapacidad
                                row = MOD_TABLAS.gdtINCAPACIDADES.Select(strCondicion)
                                ' Rows are counted separately per clasificacion, so a date holding
                                ' both an E row and an M row adds one day to DINCAP and one to
                                ' DIASM.
                                CANTIDAD_DIAS_DOBLE = row.Length()
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And CANTIDAD_DIAS_DOBLE > 6 Then
                                    CANTIDAD_DIAS_DOBLE = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If CANTIDAD_DIAS_DOBLE > 15 Then
                                        CANTIDAD_DIAS_DOBLE = 15
                                    End If
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = CANTIDAD_DIAS_DOBLE
                                mCONCEPTOS.Item("DIASM").Total = CANTIDAD_DIAS_DOBLE
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window, count and caps as DINCAP, for rows with clasificacion T, written to DIAST.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim row As DataRow()
                        Dim strCondicion As String
                        Dim CANTIDAD_DIAS_DOBLE As Integer
                        Dim FECHAINI As DateTime
                        Dim FECHAFIN As DateTime
                        CANTIDAD_DIAS_DOBLE = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then  'Pago Vigencia: "SI" Si se paga y "NO" No se paga
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                                    FECHAINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                strCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " 'Clave del Trabajador
                                strCondicion = strCondicion & "(FECHA>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and " 'Del - Al
                                strCondicion = strCondicion & "(tipo ='I') and (clasificacion = 'T')" 'Tipo de Incapacidad
                                row = MOD_TABLAS.gdtINCAPACIDADES.Select(strCondicion)
                                CANTIDAD_DIAS_DOBLE = row.Length()
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And CANTIDAD_DIAS_DOBLE > 6 Then
                                    CANTIDAD_DIAS_DOBLE = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If CANTIDAD_DIAS_DOBLE > 15 Then
                                        CANTIDAD_DIAS_DOBLE = 15
                                    End If
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = CANTIDAD_DIAS_DOBLE
                                mCONCEPTOS.Item("DIAST").Total = CANTIDAD_DIAS_DOBLE
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' As in the other count methods, a failure before the two writes leaves DIAST and its
            ' Cap1 unchanged.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type O in gdtFALTAS and writes the count to DIASO. It uses the same
    ''' PagoVigencia gate, window, start adjustment and cap of 6 for ClaveTipoNomina 1 as DIASF.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim row As DataRow()
                        Dim strCondicion As String
                        Dim CANTIDAD_DIAS_DOBLE As Integer
                        Dim FECHAINI As DateTime
                        Dim FECHAFIN As DateTime
                        CANTIDAD_DIAS_DOBLE = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then  'Pago Vigencia: "SI" Si se paga y "NO" No se paga
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                                    FECHAINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                strCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " 'Clave del Trabajador
                                strCondicion = strCondicion & "(fha194>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and " 'Del - Al
                                strCondicion = strCondicion & "(tipo ='O')" 'Tipo de Ausentismo
                                row = MOD_TABLAS.gdtFALTAS.Select(strCondicion)
                                CANTIDAD_DIAS_DOBLE = row.Length()
                                ' DIASF and DIASO count the same table separately, so each cap of
                                ' 6 applies to its own type only: 5 F rows and 4 O rows store 5
                                ' and 4, not a shared limit of 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And CANTIDAD_DIAS_DOBLE > 6 Then
                                    CANTIDAD_DIAS_DOBLE = 6
                                End If
                                mCONCEPTOS.Item("DIASO").Cap1 = CANTIDAD_DIAS_DOBLE
                                mCONCEPTOS.Item("DIASO").Total = CANTIDAD_DIAS_DOBLE
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


#End Region

End Class
