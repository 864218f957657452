' Computes payroll concept values for one worker and one period by writing Cap1 and Total on
' entries of the concept collection, looked up by text key. Most deduction methods copy a manually
' captured Cap1 into Total. Hours not worked, the overdraft fetched from a stored balance and the
' cash rounding derive their own amounts. The absence methods count matching rows in shared
' DataTables over a date window chosen by the global parameters in gPARAMS02. Rounding reads the
' TOTA and DEDU entries, so its result depends on those totals being filled first. Every method
' catches its own exception, shows it in a message box prefixed with the method name and returns
' Nothing, so one failing concept does not stop the caller from moving on.
Imports LorvavexLogic

Partial Public Class CLS_BELRETRO : Implements I_FORMULARIO

#Region "CONCEPTOS 4 BASES"

    ''' <summary>
    ''' Copies the captured amount of concept 73 into its Total. An uncaptured entry keeps whatever
    ''' Total it already had, because nothing resets it here. d_73_CuotaEMME_ below writes the same
    ''' key with the same rule.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Capturado marks a hand-entered value. Cap1 is taken as is, with no sign check or
                ' rounding.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            ' Any exception raised while reading or writing the entry is reported here and then
            ' swallowed, and the function returns Nothing.
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-to-total copy for concept 74. The worker and period arguments are not read
    ''' here; every concept method takes the same three arguments.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' With Capturado false, concept 75 is not written at all.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes key 77, which d_77_HrsNoLaboradas_ also writes after zeroing the Total. When both run
    ''' on the same collection, the one called later decides the value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' 78A is a separate text key from 78, so each entry keeps its own Cap1 and Total.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Concept 80 follows the copy rule unchanged: Total equals Cap1 only when captured.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Like 78A, the key 84A carries a letter suffix and is looked up as its own entry.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Concept 69 sits outside the numeric sequence of this region but uses the identical copy
    ''' rule.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

#End Region

#Region "CONCEPTOS 4 BASES"
    ''' <summary>
    ''' Second writer of key 73, with the same copy rule. For a captured entry, either method leaves
    ''' Total equal to Cap1.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Values hours not worked. Total is zeroed first, so an uncaptured entry, or one with both
    ''' captures at 0, ends at 0 instead of keeping an earlier amount. Cap1 holds hours, priced at
    ''' the daily wage spread over an 8-hour day. Cap2 holds a direct amount.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' Checked after Cap1, so a non-zero Cap2 replaces the hour-based value. With
                    ' Cap1 3 and Cap2 90, Total ends as 90, not 150.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Concept 86 copies its captured Cap1 like the other card-replacement charge above.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Shares its descriptive name with d_90 but writes key 91. The two entries are filled
    ''' independently.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Always overwrites concept 99 and ignores Capturado. A hand-entered Cap1 is replaced by what
    ''' GetSobreGiro returns for the worker's trimmed key, the period's current sequence and the
    ''' period key.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' RECUPERANDO SOBREGIRO DEL PERIODO ANTERIOR
        Try
            Dim oc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            Dim oP As CLS_PERIODO = mPERIODO

            Dim _SobreGiroACobrar As Double

            oc.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(oT.Clave.Trim(), oP.SecuenciaActual, oP.Clave)
            ' Total mirrors the fetched Cap1, so the recovered amount is used without adjustment.
            oc.Item("99").Total = oc.Item("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when the trimmed, upper-cased pay type equals EFECTIVO. Any other pay type
    ''' leaves REDO, TOTA and DEDU untouched. TOTA and DEDU must already hold their computed values
    ''' when this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Math.Round without a mode rounds halves to the even neighbour: 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    Dim C1 As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder can be negative. TOTA 1234.56 gives C1 1235 and C2 -0.44; TOTA
                    ' 1234.40 gives C1 1234 and C2 0.40.
                    Dim C2 As Double = .Item("TOTA").Total - C1
                    ' Rounding to cents clears the tiny residue a double subtraction leaves, so
                    ' REDO holds an exact two-decimal figure.
                    C2 = Math.Round(C2, 2)
                    .Item("REDO").Total = C2
                    .Item("TOTA").Total = C1
                    ' Adding the signed remainder to DEDU records the adjustment. With -0.44,
                    ' deductions drop by 0.44 while TOTA rises from 1234.56 to 1235. A repeated
                    ' call finds TOTA already whole, so REDO becomes 0 and DEDU does not change.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "CONCEPTOS DE AUSENTISMO"

    ''' <summary>
    ''' Counts unjustified absence days. A captured Cap1 wins. Otherwise the count is computed only
    ''' when gPARAMS02.PagoVigencia is NO. With any other value, neither Cap1 nor Total is written,
    ''' so prior values remain.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            Dim oC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oP As CLS_PERIODO = mPERIODO
            Dim _cadenaSQL As String
            Dim _drAusentismos() As DataRow
            Dim _nDias As Integer = 0
            Dim _dFecha As Date
            Dim _fechaFin As Date

            With oC
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' TipoCorteAusentismo A selects the period's cut-off dates as the window.
                        ' Any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            _dFecha = oP.FechaCorteInicial
                            _fechaFin = oP.FechaCorteFinal
                        Else
                            _dFecha = oP.FechaInicial
                            _fechaFin = oP.FechaFinal
                        End If

                        ' A last movement date inside the window moves the start to that date, so
                        ' earlier absences are skipped. A date outside the window leaves the start
                        ' alone. Example: a window from day 1 to day 15 with the last movement on
                        ' day 10 counts days 10 through 15.
                        If oT.FechaUltimoMov >= _dFecha And oT.FechaUltimoMov <= _fechaFin Then _dFecha = oT.FechaUltimoMov

                        ' Single quotes in the worker key are doubled so the key stays a valid
                        ' string literal in the DataTable filter expression. Dates enter as
                        ' dd/MM/yyyy text, and both ends of the range are inclusive.
                        _cadenaSQL = "(cve146='" & oT.Clave.Trim.Replace("'", "''") & "') and " & _
                                     "(fha194>='" & Format(_dFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(_fechaFin, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='F')"

                        ' Each matching row in gdtFALTAS counts as one day, so the day count is
                        ' simply the number of rows returned.
                        _drAusentismos = gdtFALTAS.Select(_cadenaSQL)
                        _nDias = _drAusentismos.Length

                        ' Payroll type 1 caps the count at 6: 8 matching rows yield 6, while 4
                        ' stay 4. Other payroll types are not capped.
                        If oT.ClaveTipoNomina.Trim() = "1" And _nDias > 6 Then
                            _nDias = 6
                        End If

                        .Item("DIASF").Cap1 = _nDias
                        .Item("DIASF").Total = _nDias
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days from gdtAUSENTISMOSc rows of tipo PP. Unlike the other absence
    ''' counts it has no PagoVigencia check, so an uncaptured entry is always recomputed, and it
    ''' applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            Dim oC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oP As CLS_PERIODO = mPERIODO
            Dim _cadenaSQL As String
            Dim _drAusentismos() As DataRow
            Dim _nDias As Integer = 0
            Dim _dFecha As Date
            Dim _fechaFin As Date

            With oC
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else

                    ' Uses the same absence window switch, TipoCorteAusentismo, as the
                    ' unjustified-absence count.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _dFecha = oP.FechaCorteInicial
                        _fechaFin = oP.FechaCorteFinal
                    Else
                        _dFecha = oP.FechaInicial
                        _fechaFin = oP.FechaFinal
                    End If

                    If oT.FechaUltimoMov >= _dFecha And oT.FechaUltimoMov <= _fechaFin Then _dFecha = oT.FechaUltimoMov

                    _cadenaSQL = "(cve146='" & oT.Clave.Trim.Replace("'", "''") & "') and " & _
                                 "(fha194>='" & Format(_dFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(_fechaFin, "dd/MM/yyyy") & "') and " & _
                                 "(tipo ='PP')"

                    ' A worker with no PP rows in the window gets 0 in both Cap1 and Total.
                    _drAusentismos = gdtAUSENTISMOSc.Select(_cadenaSQL)
                    _nDias = _drAusentismos.Length


                    .Item("DPXP").Cap1 = _nDias
                    .Item("DPXP").Total = _nDias

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            Dim oC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oP As CLS_PERIODO = mPERIODO
            Dim _cadenaSQL As String
            Dim _drIncapacidades() As DataRow
            Dim _nDias As Integer = 0
            Dim _dFecha As Date
            Dim _fechaFin As Date

            With oC
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' The window switch here is TipoCorteIncapacidades, separate from the
                        ' absence switch. Absences and incapacities can therefore use different
                        ' windows in the same run.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            _dFecha = oP.FechaCorteInicial
                            _fechaFin = oP.FechaCorteFinal
                        Else
                            _dFecha = oP.FechaInicial
                            _fechaFin = oP.FechaFinal
                        End If

                        If oT.FechaUltimoMov >= _dFecha And oT.FechaUltimoMov <= _fechaFin Then _dFecha = oT.FechaUltimoMov

                        _cadenaSQL = "(CLAVE_TRABAJADOR='" & oT.Clave.Trim.Replace("'", "''") & "') and " & _
                                     "(FECHA>='" & Format(_dFecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(_fechaFin, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='I') and (clasificacion = 'E')"

                        ' No cap applies here: 9 matching rows give 9 days, whatever the payroll
                        ' type.
                        _drIncapacidades = gdtINCAPACIDADES.Select(_cadenaSQL)
                        _nDias = _drIncapacidades.Length


                        .Item("DINCAP").Cap1 = _nDias
                        .Item("DINCAP").Total = _nDias
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same count as DINCAP but filtered on clasificacion M and written to DIASM. A row matches
    ''' only one clasificacion value, so the E, M and T counts never include the same row.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            Dim oC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oP As CLS_PERIODO = mPERIODO
            Dim _cadenaSQL As String
            Dim _drIncapacidades() As DataRow
            Dim _nDias As Integer = 0
            Dim _dFecha As Date
            Dim _fechaFin As Date

            With oC
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else

                    ' With PagoVigencia other than NO, the DIASM entry is left exactly as it was.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            _dFecha = oP.FechaCorteInicial
                            _fechaFin = oP.FechaCorteFinal
                        Else
                            _dFecha = oP.FechaInicial
                            _fechaFin = oP.FechaFinal
                        End If

                        If oT.FechaUltimoMov >= _dFecha And oT.FechaUltimoMov <= _fechaFin Then _dFecha = oT.FechaUltimoMov

                        _cadenaSQL = "(CLAVE_TRABAJADOR='" & oT.Clave.Trim.Replace("'", "''") & "') and " & _
                                     "(FECHA>='" & Format(_dFecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(_fechaFin, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='I') and (clasificacion = 'M')"

                        _drIncapacidades = gdtINCAPACIDADES.Select(_cadenaSQL)
                        _nDias = _drIncapacidades.Length


                        .Item("DIASM").Cap1 = _nDias
                        .Item("DIASM").Total = _nDias
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Third incapacity count, filtered on clasificacion T and written to DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oT As CLS_TRABAJADORc = mTRABAJADOR
            Dim oC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oP As CLS_PERIODO = mPERIODO
            Dim _cadenaSQL As String
            Dim _drIncapacidades() As DataRow
            Dim _nDias As Integer = 0
            Dim _dFecha As Date
            Dim _fechaFin As Date

            With oC
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            _dFecha = oP.FechaCorteInicial
                            _fechaFin = oP.FechaCorteFinal
                        Else
                            _dFecha = oP.FechaInicial
                            _fechaFin = oP.FechaFinal
                        End If

                        If oT.FechaUltimoMov >= _dFecha And oT.FechaUltimoMov <= _fechaFin Then _dFecha = oT.FechaUltimoMov

                        _cadenaSQL = "(CLAVE_TRABAJADOR='" & oT.Clave.Trim.Replace("'", "''") & "') and " & _
                                     "(FECHA>='" & Format(_dFecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(_fechaFin, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='I') and (clasificacion = 'T')"

                        ' Reads the same shared table as the other two incapacity counts; only the
                        ' clasificacion in the filter differs.
                        _drIncapacidades = gdtINCAPACIDADES.Select(_cadenaSQL)
                        _nDias = _drIncapacidades.Length


                        .Item("DIAST").Cap1 = _nDias
                        .Item("DIAST").Total = _nDias
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

End Class
