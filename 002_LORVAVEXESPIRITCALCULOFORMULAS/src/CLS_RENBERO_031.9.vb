' Payroll concept routines that each read inputs from a worker, a period and a concept collection
' keyed by concept code, and write results back into that collection's Cap1 and Total fields
' rather than returning them. Most routines move a captured amount into Total. The others price
' unworked hours from the daily wage, fetch an overdraft amount, round cash pay to whole units, or
' count absence and disability days. The counts come from global DataTables, filtered by worker
' key and by a date window built from the period and the gPARAMS02 settings. The rounding routine
' reads TOTA and adjusts DEDU, so it must run after both hold their final values. Every routine
' catches its own exceptions and shows them in a message box, so one failing concept does not stop
' the others.
Imports System.Windows.Forms


Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "ban"
#Region "Avance Enero 2024 Avance 7"
    ''' <summary>
    ''' Takes the amount for concept 78 only when it was captured: Total becomes Cap1, for example
    ''' Cap1 250.00 gives Total 250.00. When Capturado is false, Total is not touched and keeps
    ''' whatever value it already held.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception inside, such as one raised by Item, ends up in the Catch below; it is
        ' shown to the user and not rethrown.
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            ' The routine name is put in front of the message so the user can tell which concept
            ' failed when several run in one pass.
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 78A follows the same capture rule as 78: Total copies Cap1 only when Capturado is
    ''' set.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 79 is taken only from capture; nothing is computed from the worker or the period.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 80 follows the captured-amount rule; a non-captured concept keeps its earlier Total.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 81 copies captured Cap1 into Total.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 82 copies captured Cap1 into Total; for example a captured 1200.00 stays 1200.00.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 83 follows the same capture-only rule as 82.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 84 copies captured Cap1 into Total.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 84A copies captured Cap1 into Total; the letter suffix is part of the collection
    ''' key.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 copies captured Cap1 into Total when Capturado is set.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 copies captured Cap1 into Total when Capturado is set.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices captured unworked hours for concept 77, or takes a captured amount that overrides
    ''' that price.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With, .SueldoDiario resolves against the worker, while the
                ' concept calls are written out in full.
                With mTRABAJADOR
                    ' Total is cleared first, so a concept that is not captured, or is captured
                    ' with zero in both fields, ends at 0 rather than at a stale value.
                    mCONCEPTOS.Item("77").Total = 0
                    ' Cap1 holds hours and is priced at a daily wage of 8 hours. For example,
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 = 50 per hour, times 3, for a Total
                    ' of 150.
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Son 8 horas al dia
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        ' Checked after the hours, so a non-zero Cap2 wins. With Cap1 3 and Cap2
                        ' 120, Total ends at 120, not 150.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 85 copies captured Cap1 into Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 86 copies captured Cap1 into Total.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 87 copies captured Cap1 into Total when Capturado is set.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 90 copies captured Cap1 into Total when Capturado is set.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 91 uses its own key "91" and the same capture rule as 90.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 99 is filled on every run from CLS_CONCEPTO.GetSobreGiro, whatever its capture
    ''' state.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Inside this innermost With, .SecuenciaActual and .Clave resolve against the
                    ' period, while the worker key is written out in full.
                    With mPERIODO
                        Dim ldSG As Double
                        ' The worker key is trimmed before the lookup. The result lands in both
                        ' Cap1 and Total, so any captured value for 99 is replaced.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For cash-paid workers, rounds the net total to a whole amount and books the removed fraction
    ''' as the REDO concept.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The pay type is trimmed and upper-cased, so " efectivo " also matches. For other
                ' pay types, REDO, TOTA and DEDU are left as they are.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim lTotal As Double
                    Dim lDecimales As Double

                    ' TOTA must already hold its final value. Math.Round with 0 digits rounds
                    ' halves to even, so 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    lTotal = Math.Round((.Item("TOTA").Total), 0)
                    ' The difference is the part removed by rounding. For example, 1234.56 rounds
                    ' to 1235 and gives -0.44, while 1234.30 rounds to 1234 and gives 0.30.
                    lDecimales = .Item("TOTA").Total - lTotal
                    ' Rounding to cents drops the binary floating-point residue that the
                    ' subtraction can leave.
                    lDecimales = Math.Round(lDecimales, 2)
                    .Item("REDO").Total = lDecimales
                    .Item("TOTA").Total = lTotal
                    ' DEDU must already be computed, because REDO is added to it here. A 0.30
                    ' fraction raises the deductions by 0.30; a -0.44 fraction lowers them by
                    ' 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Bonus days come only from capture: Total copies Cap1 when DAGU is captured, otherwise it is
    ''' left as is.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' With three nested blocks, .Item binds to the innermost object, mCONCEPTOS.
                    With mCONCEPTOS
                        'toma para el total lo capturado
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing days follow the same capture-only rule as DAGU, under the key DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'toma para el total lo capturado
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's fault rows in a date window as DIASF days, unless a value was captured.
    ''' Being Overridable, a derived class can replace this count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCadena As String
            Dim lrowF() As DataRow    ' fta94Row                  'NOV_03_2022
            Dim lCont As Integer
            Dim lvFechaInicioRelBaj As Date                        'NOV_03_2022
            Dim lvFechaFinRelBaj As Date                           'NOV_03_2022

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Starts the count at 0. When the DIASF concept is not captured and
                        ' PagoVigencia is not "NO", nothing is written and DIASF keeps its
                        ' previous values.
                        lCont = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Setting "A" takes the period's cut-off dates, any other value
                                ' takes the period's own start and end. The dot names resolve
                                ' against the innermost With, the period.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte anterior
                                    lvFechaInicioRelBaj = .FechaCorteInicial
                                    lvFechaFinRelBaj = .FechaCorteFinal
                                Else 'corte del periodo
                                    lvFechaInicioRelBaj = .FechaInicial
                                    lvFechaFinRelBaj = .FechaFinal
                                End If

                                ' A last movement inside the window moves the start up to that
                                ' date, so earlier faults are ignored. For example, a window from
                                ' 01/03 to 15/03 with a movement on 08/03 counts 08/03 to 15/03,
                                ' both ends included.
                                If mTRABAJADOR.FechaUltimoMov >= lvFechaInicioRelBaj And mTRABAJADOR.FechaUltimoMov <= lvFechaFinRelBaj Then lvFechaInicioRelBaj = mTRABAJADOR.FechaUltimoMov

                                ' Filter expression for DataTable.Select on the worker key, the
                                ' fha194 date range and type F. Doubling apostrophes keeps a key
                                ' such as O'Neil inside the string literal. Dates are written as
                                ' day/month/year.
                                lCadena = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(lvFechaInicioRelBaj, "dd/MM/yyyy") & "' and fha194<='" & Format(lvFechaFinRelBaj, "dd/MM/yyyy") & "') and (tipo ='F')"                'NOV_03_2022 
                                lrowF = MOD_TABLAS.gdtFALTAS.Select(lCadena)
                                ' Each matching row counts as one day. After this count, payroll
                                ' type "1" caps it at 6, so 8 fault rows become 6.
                                lCont = lrowF.Length
                                'MOD_17NOV2021 INICIO
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And lCont > 6 Then lCont = 6
                                ' The count goes into both Cap1 and Total, so later formulas get
                                ' the same number from either field.
                                mCONCEPTOS.Item("DIASF").Cap1 = lCont
                                mCONCEPTOS.Item("DIASF").Total = lCont
                                ''FIN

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
    ''' Counts paternity leave rows, of type PP, as DPXP days unless a value was captured. Unlike
    ''' the other day counters, there is no PagoVigencia check.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCadena As String
            Dim lrowF() As DataRow    ' fta94Row                  'NOV_03_2022
            Dim lCont As Integer
            Dim lvFechaInicioRelBaj As Date                        'NOV_03_2022
            Dim lvFechaFinRelBaj As Date                           'NOV_03_2022

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        lCont = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' Uses the absence cut-off setting, the same one as DIASF, to choose
                            ' between the cut-off dates and the period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte anterior
                                lvFechaInicioRelBaj = .FechaCorteInicial
                                lvFechaFinRelBaj = .FechaCorteFinal
                            Else 'corte del periodo
                                lvFechaInicioRelBaj = .FechaInicial
                                lvFechaFinRelBaj = .FechaFinal
                            End If

                            ' A last movement inside the window moves its start up to that date,
                            ' as in DIASF.
                            If mTRABAJADOR.FechaUltimoMov >= lvFechaInicioRelBaj And mTRABAJADOR.FechaUltimoMov <= lvFechaFinRelBaj Then lvFechaInicioRelBaj = mTRABAJADOR.FechaUltimoMov

                            ' The filter reads the gdtAUSENTISMOSc table, not the faults table,
                            ' with the same column names, and keeps only type PP.
                            lCadena = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(lvFechaInicioRelBaj, "dd/MM/yyyy") & "' and fha194<='" & Format(lvFechaFinRelBaj, "dd/MM/yyyy") & "') and (tipo ='PP')"                'NOV_03_2022 
                            lrowF = MOD_TABLAS.gdtAUSENTISMOSc.Select(lCadena)
                            ' No cap is applied here: every matching row counts, so 9 rows give 9
                            ' days.
                            lCont = lrowF.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = lCont
                            mCONCEPTOS.Item("DPXP").Total = lCont
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCadena As String
            Dim lrowF() As DataRow    ' fta94Row                  'NOV_03_2022
            Dim lCont As Integer
            Dim lvFechaInicioRelBaj As Date                        'NOV_03_2022
            Dim lvFechaFinRelBaj As Date                           'NOV_03_2022

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        lCont = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' The disability cut-off setting chooses the window, separately
                                ' from the absence setting used by DIASF and DPXP.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'corte anterior
                                    lvFechaInicioRelBaj = .FechaCorteInicial
                                    lvFechaFinRelBaj = .FechaCorteFinal
                                Else 'corte del periodo
                                    lvFechaInicioRelBaj = .FechaInicial
                                    lvFechaFinRelBaj = .FechaFinal
                                End If

                                ' A last movement inside the window moves its start up to that
                                ' date, as in the other day counters.
                                If mTRABAJADOR.FechaUltimoMov >= lvFechaInicioRelBaj And mTRABAJADOR.FechaUltimoMov <= lvFechaFinRelBaj Then lvFechaInicioRelBaj = mTRABAJADOR.FechaUltimoMov

                                'NOV_03_2022
                                lCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(lvFechaInicioRelBaj, "dd/MM/yyyy") & "' and FECHA<='" & Format(lvFechaFinRelBaj, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' The disability table is filtered on CLAVE_TRABAJADOR and FECHA
                                ' instead of cve146 and fha194.
                                lrowF = MOD_TABLAS.gdtINCAPACIDADES.Select(lCadena)
                                lCont = lrowF.Length
                                ' Periods whose category starts with S cap the count at 6, so 8
                                ' rows become 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lCont > 6 Then lCont = 6
                                ' Periods starting with Q cap at 15 only when the worker's
                                ' CategoriaFactor is "C" and PagoConfianza is set. For example, 18
                                ' rows give 15 in that case, and 18 rows otherwise.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lCont > 15 Then lCont = 15
                                mCONCEPTOS.Item("DINCAP").Cap1 = lCont
                                mCONCEPTOS.Item("DINCAP").Total = lCont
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
    ''' Counts maternity disability rows, class M, as DIASM days, using the same window, gate and
    ''' caps as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCadena As String
            Dim lrowF() As DataRow    ' fta94Row                  'NOV_03_2022
            Dim lCont As Integer
            Dim lvFechaInicioRelBaj As Date                        'NOV_03_2022
            Dim lvFechaFinRelBaj As Date                           'NOV_03_2022

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        lCont = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'corte anterior
                                    lvFechaInicioRelBaj = .FechaCorteInicial
                                    lvFechaFinRelBaj = .FechaCorteFinal
                                Else 'corte del periodo
                                    lvFechaInicioRelBaj = .FechaInicial
                                    lvFechaFinRelBaj = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lvFechaInicioRelBaj And mTRABAJADOR.FechaUltimoMov <= lvFechaFinRelBaj Then lvFechaInicioRelBaj = mTRABAJADOR.FechaUltimoMov

                                ' Differs from the DINCAP filter only in clasificacion 'M'.
                                lCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(lvFechaInicioRelBaj, "dd/MM/yyyy") & "' and FECHA<='" & Format(lvFechaFinRelBaj, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"                'NOV_03_2022
                                lrowF = MOD_TABLAS.gdtINCAPACIDADES.Select(lCadena)
                                lCont = lrowF.Length
                                ' The same S and Q caps as DINCAP apply to maternity days.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lCont > 6 Then lCont = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lCont > 15 Then lCont = 15

                                mCONCEPTOS.Item("DIASM").Cap1 = lCont
                                mCONCEPTOS.Item("DIASM").Total = lCont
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
    ''' Counts work-risk disability rows, class T, as DIAST days, using the same window, gate and
    ''' caps as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCadena As String
            Dim lrowF() As DataRow    ' fta94Row                  'NOV_03_2022
            Dim lCont As Integer
            Dim lvFechaInicioRelBaj As Date                        'NOV_03_2022
            Dim lvFechaFinRelBaj As Date                           'NOV_03_2022

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        lCont = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'corte anterior
                                    lvFechaInicioRelBaj = .FechaCorteInicial
                                    lvFechaFinRelBaj = .FechaCorteFinal
                                Else 'corte del periodo
                                    lvFechaInicioRelBaj = .FechaInicial
                                    lvFechaFinRelBaj = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lvFechaInicioRelBaj And mTRABAJADOR.FechaUltimoMov <= lvFechaFinRelBaj Then lvFechaInicioRelBaj = mTRABAJADOR.FechaUltimoMov

                                ' Differs from the DINCAP filter only in clasificacion 'T'.
                                lCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(lvFechaInicioRelBaj, "dd/MM/yyyy") & "' and FECHA<='" & Format(lvFechaFinRelBaj, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"                'NOV_03_2022
                                lrowF = MOD_TABLAS.gdtINCAPACIDADES.Select(lCadena)
                                lCont = lrowF.Length
                                ' The same S and Q caps apply: 20 rows in an S period give 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lCont > 6 Then lCont = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lCont > 15 Then lCont = 15
                                ' Cap1 and Total both receive the capped count, as in the other
                                ' day counters.
                                mCONCEPTOS.Item("DIAST").Cap1 = lCont
                                mCONCEPTOS.Item("DIAST").Total = lCont
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
#End Region
#End Region


End Class
