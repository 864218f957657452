' Computes payroll concept amounts and day counts for one worker in one period, writing results
' into the shared concept collection passed to every method. Most methods follow one rule: when a
' concept's Capturado flag is set, its captured Cap1 becomes its Total and no formula runs.
' Otherwise, some methods derive the value from worker fields, period dates and the global
' parameter object gPARAMS02, or by counting rows in the global tables gdtFALTAS, gdtAUSENTISMOSc
' and gdtINCAPACIDADES. Several methods read totals such as DNOM, TOTA and DEDU, so those concepts
' must already be computed when these run. Each method traps its own exceptions and shows them in
' a message box, so one failing concept does not stop the caller.
Imports LogicGlobal.Funciones
Imports System.Math
Imports System.Data
Imports System.Data.OleDb

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "77" for workers whose type code starts with "SM". A captured Cap1 wins.
    ''' Otherwise the amount depends on the company key. Companies "001" and "002" get 5% of the
    ''' daily salary times the DNOM total. Company "004" gets a fixed 284. Any other company, or any
    ''' other worker type, leaves Total as it was. d_77_HrsNoLaboradas_ also writes concept "77", so
    ''' whichever of the two runs later decides the final Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        '*** SOLO PARA TRABAJADORES SINDICALIZADOS
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' DNOM must already hold the day count for this period. Example:
                                ' SueldoDiario 400 and DNOM 7 give 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = (.SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total)
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' This is a flat amount that does not scale with the days in DNOM
                                ' or with the salary.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' On any exception only the message is shown. Total keeps whatever value it had
            ' reached, and nothing is rethrown to the caller.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept: when Capturado is false nothing is written, so Total keeps whatever
    ''' value it held before this call. The same rule holds for the capture-only methods that
    ''' follow, down to d_91.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key "78A" is a separate entry in the collection from "78". Each is captured and copied on
    ''' its own.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Same capture-only rule. An uncaptured concept "84" is not reset to zero here.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Captured notes amount copied straight to Total with no scaling or sign change.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Unlike the capture-only methods, this one first zeroes concept "77", so an uncaptured
    ''' concept ends at 0. Cap1 is taken as hours, paid at one eighth of the daily salary each. A
    ''' nonzero Cap2 is checked second and replaces that figure with a fixed amount. Example:
    ''' SueldoDiario 400 and Cap1 3 give 50 × 3 = 150. Adding Cap2 200 makes Total 200.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' With Cap1 at 0 the hourly formula is skipped and Total stays 0, unless
                        ' Cap2 supplies an amount.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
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

    ''' <summary>
    ''' Capture-only: a replacement charge exists only when the amount was entered by hand as Cap1.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Capture-only. Concepts "90" and "91" are kept apart, each copying its own Cap1.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado. Cap1 is overwritten on every call with the value GetSobreGiro returns for
    ''' the trimmed worker key, the period's current sequence and the period key. Total is then
    ''' copied from Cap1 through a Double. Any captured value is therefore replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        Dim Monto As Double
                        Monto = mCONCEPTOS.Item("99").Cap1
                        mCONCEPTOS.Item("99").Total = Monto
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash-paid workers only, rounds the net total TOTA to a whole unit. The difference is
    ''' recorded in REDO and added to the deductions DEDU. The TipoPago check trims the value and
    ''' ignores case. TOTA and DEDU must already be final when this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim Total As Double
                    Total = .Item("TOTA").Total
                    ' Math.Round with no mode uses banker's rounding: 1234.5 becomes 1234, and
                    ' 1235.5 becomes 1236.
                    Total = Math.Round(Total, 0)
                    '*** REDONDEO ***
                    Dim Redondeo As Double
                    ' The original TOTA is read again here, before it is replaced two lines below,
                    ' so the difference is taken against the unrounded value. Example: 1234.56
                    ' rounds to 1235, giving 1234.56 − 1235 = −0.44.
                    Redondeo = .Item("TOTA").Total - Total
                    ' The subtraction of Doubles can leave a tail such as −0.4400000000001, so it
                    ' is trimmed to cents before being stored.
                    Redondeo = Math.Round(Redondeo, 2)
                    .Item("REDO").Total = Redondeo
                    .Item("TOTA").Total = Total
                    ' REDO is added as signed, so a round-up lowers DEDU and a round-down raises
                    ' it. Running the method a second time would set REDO to 0, because TOTA is
                    ' already whole, while DEDU keeps the first adjustment.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only day count: the With blocks on worker and period are not used. An uncaptured
    ''' DAGU keeps its prior Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same capture-only rule for PTU days. Nothing is derived from the period or the worker.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Counts unexcused absence days. A captured Cap1 wins. Otherwise counting runs only when
    ''' gPARAMS02.PagoVigencia converts to the string "NO"; for any other value DIASF is left
    ''' untouched. Each matching row in gdtFALTAS counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mVal As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If CType(gPARAMS02.PagoVigencia, String) = "NO" Then
                                Dim mSQL As String
                                Dim drs As DataRow()
                                Dim mFI As Date
                                Dim mFF As Date
                                ' Parameter "A" selects the period's cutoff dates as the counting
                                ' window. Any other value uses the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFI = mPERIODO.FechaCorteInicial
                                    mFF = mPERIODO.FechaCorteFinal
                                Else
                                    mFI = mPERIODO.FechaInicial
                                    mFF = mPERIODO.FechaFinal
                                End If

                                ' A last movement date inside the window moves the start to that
                                ' date, so absences before a rehire or change are not counted.
                                ' Example: window from day 1 to day 15 and a movement on day 10
                                ' mean only days 10 through 15 are searched. A movement date
                                ' outside the window changes nothing.
                                If mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF Then
                                    mFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' DataTable.Select filter on worker key, date column fha194
                                ' between both bounds inclusive, and type 'F'. Single quotes in
                                ' the key are doubled so the filter string stays well formed.
                                ' Dates are written into the filter as dd/MM/yyyy text.
                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" + Format(mFI, "dd/MM/yyyy") + "' and fha194<='" + Format(mFF, "dd/MM/yyyy") + "') and (tipo ='F')"
                                drs = gdtFALTAS.Select(mSQL)
                                mVal = drs.Length
                                '***** FALTAS MAXIMO 6 DIAS
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mVal > 6 Then
                                    mVal = 6
                                End If
                                '*****
                                mCONCEPTOS.Item("DIASF").Cap1 = mVal
                                mCONCEPTOS.Item("DIASF").Total = mVal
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
    ''' Counts paternity-leave days with the same window and last-movement logic as DIASF, but from
    ''' gdtAUSENTISMOSc rows of type 'PP'. This method has no PagoVigencia check, so uncaptured
    ''' values are recalculated whatever that parameter is. No cap is applied to the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mVal As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mSQL As String
                            Dim drs As DataRow()
                            Dim mFI As Date
                            Dim mFF As Date
                            ' This uses the absence cutoff parameter TipoCorteAusentismo, not the
                            ' incapacity one, matching DIASF.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFI = mPERIODO.FechaCorteInicial
                                mFF = mPERIODO.FechaCorteFinal
                            Else
                                mFI = mPERIODO.FechaInicial
                                mFF = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF Then
                                mFI = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter has the same shape as the DIASF filter but with type
                            ' 'PP'. Each matching row adds one day.
                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" + Format(mFI, "dd/MM/yyyy") + "' and fha194<='" + Format(mFF, "dd/MM/yyyy") + "') and (tipo ='PP')"
                            drs = gdtAUSENTISMOSc.Select(mSQL)
                            mVal = drs.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = mVal
                            mCONCEPTOS.Item("DPXP").Total = mVal
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES, using rows of type 'I' and
    ''' classification 'E'. The window comes from TipoCorteIncapacidades, so it can differ from the
    ''' absence window. The count only runs when PagoVigencia is "NO". Caps depend on the period
    ''' category rather than on the worker's pay type.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mVal As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If CType(gPARAMS02.PagoVigencia, String) = "NO" Then
                                Dim mSQL As String
                                Dim drs As DataRow()
                                Dim mFI As Date
                                Dim mFF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFI = mPERIODO.FechaCorteInicial
                                    mFF = mPERIODO.FechaCorteFinal
                                Else
                                    mFI = mPERIODO.FechaInicial
                                    mFF = mPERIODO.FechaFinal
                                End If

                                ' As in the absence counters, a last movement inside the window
                                ' moves its start forward to that movement date.
                                If mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF Then
                                    mFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table uses different column names (CLAVE_TRABAJADOR, FECHA)
                                ' from the absence tables, so the filters cannot be shared as-is.
                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" + Format(mFI, "dd/MM/yyyy") + "' and FECHA<='" + Format(mFF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'E')"
                                drs = gdtINCAPACIDADES.Select(mSQL)
                                mVal = drs.Length

                                ' ********* INCAP MAXIMO 6 DIAS
                                If Mid$(mPERIODO.Categoria, 1, 1) = "S" And mVal > 6 Then
                                    mVal = 6
                                End If
                                '********* QUINCENALES DE CONFIANZA MAXIMO 15 DIAS
                                If Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mVal > 15 Then
                                    mVal = 15
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = mVal
                                mCONCEPTOS.Item("DINCAP").Total = mVal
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
    ''' Same logic as c_DINCAP_DiasIncapacidadEG, but counting classification 'M' rows. A change to
    ''' the window or the caps in one method has to be repeated in the other to keep them
    ''' consistent.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mVal As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If CType(gPARAMS02.PagoVigencia, String) = "NO" Then
                                Dim mSQL As String
                                Dim drs As DataRow()
                                Dim mFI As Date
                                Dim mFF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFI = mPERIODO.FechaCorteInicial
                                    mFF = mPERIODO.FechaCorteFinal
                                Else
                                    mFI = mPERIODO.FechaInicial
                                    mFF = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF Then
                                    mFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The only difference from the general-illness filter is
                                ' clasificacion 'M'.
                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" + Format(mFI, "dd/MM/yyyy") + "' and FECHA<='" + Format(mFF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'M')"
                                drs = gdtINCAPACIDADES.Select(mSQL)
                                mVal = drs.Length

                                ' ********* INCAP MAXIMO 6 DIAS
                                If Mid$(mPERIODO.Categoria, 1, 1) = "S" And mVal > 6 Then
                                    mVal = 6
                                End If
                                '********* QUINCENALES DE CONFIANZA MAXIMO 15 DIAS
                                If Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mVal > 15 Then
                                    mVal = 15
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = mVal
                                mCONCEPTOS.Item("DIASM").Total = mVal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
