' Computes payroll deduction amounts and day counts for one worker in one period, writing each
' result into the shared concept collection under its concept code. Every method takes the same
' worker, period and collection arguments and shows any exception in a message box instead of
' rethrowing it, so a failing concept leaves earlier values in place and the run continues. Most
' deductions copy the captured Cap1 into Total when Capturado is set. The rest derive values from
' the daily wage, other concept totals, a sobregiro lookup or the global absence and incapacity
' tables. The musicians' dues read DNOM and the rounding step rewrites TOTA and DEDU, so both need
' those totals computed first.
Option Strict Off
Option Explicit On
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO.CONCEPTOS
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CLS_SFORMULA
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


    ''' <summary>
    ''' Union dues for workers whose type starts with "SM". The result is written to concept "77",
    ''' the same code d_77_HrsNoLaboradas_ writes, so whichever of the two runs later decides the
    ''' final value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount always wins over the formula below.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Only the first two characters of the trimmed worker type are compared,
                        ' so "SM" and any longer type starting with it both qualify. For other
                        ' types, and for "SM" workers of companies other than 001, 002 and 004,
                        ' the Total of 77 is left as it was.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of the daily wage times the payroll days in DNOM,
                                ' e.g. SueldoDiario 400 and DNOM 15 give 400 * 0.05 * 15 = 300.
                                ' DNOM must already hold this period's days.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 pays a flat amount that does not depend on wage or
                                ' days.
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
    ''' Capture-only concept: when 78 is not captured, Total is not reset here and keeps whatever it
    ''' held before the call.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same capture-only rule, applied to concept 78A.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Concept 79 takes its amount only from manual capture; no formula exists for it here.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture-only deduction for concept 80.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture-only deduction for concept 81. An uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture-only deduction for concept 82.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture-only deduction for concept 83.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture-only deduction for concept 84.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture-only deduction for concept 84A. The code key keeps its letter suffix, so the lookup
    ''' must match "84A" exactly.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture-only deduction for concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Capture-only deduction for concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Charges captured unworked hours against concept "77" at an hourly rate of one eighth of the
    ''' daily wage.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is cleared first, so an uncaptured worker, or one with both captures
                    ' at zero, ends with 0 rather than a stale amount.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 holds hours, e.g. SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 =
                        ' 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is a direct amount and replaces the hourly result, e.g.
                        ' Cap1 3 and Cap2 200 give 200.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only deduction for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only deduction for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Capture-only deduction for concept 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only deduction for concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only deduction for concept 91.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Overdraft deduction that ignores Capturado. Cap1 is overwritten on every call with the value
    ''' returned by the lookup.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' Inside the period With block, SecuenciaActual and Clave are the
                        ' period's, while the worker key is passed trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        ' Total mirrors the freshly looked-up Cap1, so any hand-entered value in
                        ' Cap1 is discarded.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rounds the net pay of cash-paid workers to whole units and books the difference as concept
    ''' REDO. It must run after TOTA and DEDU are final.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim rDec As Double, rent As Double

        Try
            With mCONCEPTOS

                ' The comparison ignores case and surrounding spaces; any other payment type
                ' leaves TOTA, REDO and DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so an exact .50 goes to the
                    ' even neighbour: 1234.50 becomes 1234, and 1235.50 becomes 1236.
                    rDec = System.Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is original minus rounded, e.g. 1234.56 rounds to 1235 and
                    ' gives -0.44, while 1234.40 rounds to 1234 and gives 0.40.
                    rent = .Item("TOTA").Total - rDec
                    ' Rounding to cents removes floating-point residue from the subtraction.
                    rent = Math.Round(rent, 2)

                    .Item("REDO").Total = CDbl(rent)
                    .Item("TOTA").Total = CDbl(rDec)

                    ' The signed difference is added to deductions so that perceptions minus DEDU
                    ' still match the rounded TOTA. A second call finds TOTA already whole and
                    ' adds 0.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Aguinaldo days come only from capture; with no capture the Total of DAGU is left unchanged.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' PTU days come only from capture, in the same way as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Counts unjustified absence days as the number of matching rows in gdtFALTAS, so each row
    ''' stands for one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim rDias As Integer
        Dim strFiltro As String
        Dim datRows() As DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    rDias = 0

                    ' A captured count overrides the table. Exit Function leaves before Cap1 would
                    ' be overwritten.
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                        Exit Function

                    End If

                    ' Days are counted only when PagoVigencia is "NO". For any other value nothing
                    ' is written and DIASF keeps its prior Cap1 and Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim r_DateIni As Date
                        Dim r_DateFin As Date

                        ' "A" selects the period's cutoff window for absences; any other value
                        ' uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            r_DateIni = mPERIODO.FechaCorteInicial
                            r_DateFin = mPERIODO.FechaCorteFinal
                        Else
                            r_DateIni = mPERIODO.FechaInicial
                            r_DateFin = mPERIODO.FechaFinal
                        End If

                        ' A last movement inside the window moves the start to that date, so
                        ' absences before it are not counted. A date outside the window has no
                        ' effect.
                        If mTRABAJADOR.FechaUltimoMov >= r_DateIni And mTRABAJADOR.FechaUltimoMov <= r_DateFin Then
                            r_DateIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Single quotes in the worker key are doubled so the key cannot break the
                        ' filter's string literal. The dates are sent as dd/MM/yyyy text, and both
                        ' ends of the range are inclusive.
                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                                   "and (fha194>='" & Format(r_DateIni, "dd/MM/yyyy") & "' and fha194<='" & Format(r_DateFin, "dd/MM/yyyy") & "') " &
                                   "and (tipo ='F')"

                        datRows = gdtFALTAS.Select(strFiltro)
                        rDias = datRows.Length

                        ' Payroll type "1" caps the count at 6, e.g. 8 matching rows give 6. Other
                        ' payroll types have no cap.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And rDias > 6 Then
                            rDias = 6
                        End If

                        ' Cap1 is set together with Total, so later readers of either see the
                        ' computed count.
                        .Item("DIASF").Cap1 = rDias
                        .Item("DIASF").Total = rDias

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days as rows of type "PP" in gdtAUSENTISMOSc, using the same window
    ''' and last-movement rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim rDias As Integer
        Dim strFiltro As String
        Dim datRows() As DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    rDias = 0

                    ' Unlike DIASF, DINCAP and DIASM, the count does not depend on PagoVigencia;
                    ' every uncaptured worker is recounted.
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        Dim r_DateIni As Date
                        Dim r_DateFin As Date

                        ' The absence cutoff setting, not the incapacity one, picks the window
                        ' here.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            r_DateIni = mPERIODO.FechaCorteInicial
                            r_DateFin = mPERIODO.FechaCorteFinal
                        Else
                            r_DateIni = mPERIODO.FechaInicial
                            r_DateFin = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= r_DateIni And mTRABAJADOR.FechaUltimoMov <= r_DateFin Then
                            r_DateIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                                   "and (fha194>='" & Format(r_DateIni, "dd/MM/yyyy") & "' and fha194<='" & Format(r_DateFin, "dd/MM/yyyy") & "') " &
                                   "and (tipo ='PP')"

                        datRows = gdtAUSENTISMOSc.Select(strFiltro)
                        ' No cap applies, so every matching row counts.
                        rDias = datRows.Length

                        .Item("DPXP").Cap1 = rDias
                        .Item("DPXP").Total = rDias
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES rows with tipo "I" and
    ''' clasificacion "E". A captured value or a PagoVigencia other than "NO" skips the count, as in
    ''' DIASF.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim rDias As Integer
        Dim strFiltro As String
        Dim datRows() As DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    rDias = 0

                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1

                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim r_DateIni As Date
                        Dim r_DateFin As Date

                        ' Incapacities use their own cutoff setting, TipoCorteIncapacidades, so
                        ' their window can differ from the absence window.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            r_DateIni = mPERIODO.FechaCorteInicial
                            r_DateFin = mPERIODO.FechaCorteFinal
                        Else
                            r_DateIni = mPERIODO.FechaInicial
                            r_DateFin = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= r_DateIni And mTRABAJADOR.FechaUltimoMov <= r_DateFin Then
                            r_DateIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' This table uses the CLAVE_TRABAJADOR and FECHA columns instead of the
                        ' absence tables' cve146 and fha194, with the same quote escaping and
                        ' inclusive date range.
                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                                   "and (FECHA>='" & Format(r_DateIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(r_DateFin, "dd/MM/yyyy") & "') " &
                                   "and (tipo ='I') and (clasificacion = 'E')"

                        datRows = gdtINCAPACIDADES.Select(strFiltro)

                        rDias = datRows.Length

                        ' A period category starting with "S" caps the count at 6, e.g. 9 rows
                        ' give 6.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And rDias > 6 Then
                            rDias = 6
                        End If

                        ' In a period category starting with "Q", workers with CategoriaFactor "C"
                        ' are capped at 15 only when PagoConfianza is set; the count is uncapped
                        ' otherwise.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                            If gPARAMS02.PagoConfianza And rDias > 15 Then
                                rDias = 15
                            End If
                        End If

                        .Item("DINCAP").Cap1 = rDias
                        .Item("DINCAP").Total = rDias

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity days follow exactly the DINCAP rules, differing only in the concept
    ''' code DIASM and clasificacion "M".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim rDias As Integer
        Dim strFiltro As String
        Dim datRows() As DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    rDias = 0

                    ' A captured count overrides the table and ends the method.
                    If .Item("DIASM").Capturado Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim r_DateIni As Date
                        Dim r_DateFin As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            r_DateIni = mPERIODO.FechaCorteInicial
                            r_DateFin = mPERIODO.FechaCorteFinal
                        Else
                            r_DateIni = mPERIODO.FechaInicial
                            r_DateFin = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= r_DateIni And mTRABAJADOR.FechaUltimoMov <= r_DateFin Then
                            r_DateIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only rows with clasificacion "M" are counted, so general-illness rows in
                        ' the same table are not included in this count.
                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                                   "and (FECHA>='" & Format(r_DateIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(r_DateFin, "dd/MM/yyyy") & "') " &
                                   "and (tipo ='I') and (clasificacion = 'M')"

                        datRows = gdtINCAPACIDADES.Select(strFiltro)

                        rDias = datRows.Length

                        ' Uses the same 6-day cap for "S" periods as DINCAP.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And rDias > 6 Then
                            rDias = 6
                        End If

                        ' Uses the same 15-day cap as DINCAP, applied to "C"-factor workers in "Q"
                        ' periods when PagoConfianza is set.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                            If gPARAMS02.PagoConfianza And rDias > 15 Then
                                rDias = 15
                            End If
                        End If

                        ' Cap1 and Total get the same count, so the computed value reads like a
                        ' capture for anything that inspects Cap1.
                        .Item("DIASM").Cap1 = rDias
                        .Item("DIASM").Total = rDias

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
