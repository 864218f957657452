' Computes day counts and one benefit amount for a worker's payroll period, and stores every
' result in the concept collection passed in rather than returning it. Most day counters follow
' one path. A concept already captured by hand keeps its Cap1 as Total. Otherwise, when
' gPARAMS02.PagoVigencia is "NO", a date window is taken from the period's cut dates or calendar
' dates, moved to start at the worker's last movement date when that date falls inside it, and the
' matching rows in a shared global DataTable are counted. The summing methods depend on call
' order: DAUS and DNOM read the totals the counters leave behind, and the prevision social method
' reads DNOM. Errors are caught and shown in a message box, and any concept values written before
' the failure stay in place.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's incapacity days of classification 'T' in the period from
    ''' gdtINCAPACIDADES and writes the count to both Cap1 and Total of DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            ' A hand-captured value wins: Total is copied from Cap1 and no rows are counted.
            If _CONCEPTOS("DIAST").Capturado Then
                _CONCEPTOS("DIAST").Total = _CONCEPTOS("DIAST").Cap1

            Else

                ' Any PagoVigencia value other than "NO" skips the count entirely and leaves DIAST
                ' as it was.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim _Desde, _Hasta As Date


                    ' TipoCorteIncapacidades "A" selects the period's cut dates; any other value
                    ' selects its calendar start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If


                    ' Worked example: a window of 01/03 to 15/03 with a last movement on 10/03
                    ' counts only 10/03 to 15/03. A movement date outside the window leaves the
                    ' window unchanged. Both ends are inclusive, and And evaluates both
                    ' comparisons.
                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If
                    ' Apostrophes in the worker key are doubled so that the key stays inside the
                    ' quoted literal of the Select filter. Dates are written as dd/MM/yyyy text.
                    Dim _SQL As String = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(_Desde, "dd/MM/yyyy") & "' and FECHA<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='I')"
                    _SQL = _SQL & " and (clasificacion = 'T')"
                    Dim dr() As DataRow = gdtINCAPACIDADES.Select(_SQL)

                    ' Each matching row counts as one day, so two rows for the same date count
                    ' twice.
                    _DIAS = dr.Length

                    ' Periods whose category starts with "S" are capped at 6 days. For example, 8
                    ' matching rows give 6.
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And _DIAS > 6 Then
                        _DIAS = 6
                    End If

                    ' Periods whose category starts with "Q" are capped at 15 days, but only for
                    ' workers with CategoriaFactor "C" when PagoConfianza is on. For example, 17
                    ' rows give 15; for any other worker, 17 stay 17.
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And _DIAS > 15 Then
                        _DIAS = 15
                    End If


                    ' Both fields are written because DAUS sums the Cap1 values and the Total
                    ' values separately.
                    _CONCEPTOS("DIAST").Cap1 = _DIAS
                    _CONCEPTOS("DIAST").Total = _DIAS
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'O' rows in gdtFALTAS with the same capture, PagoVigencia and window rules as
    ''' DIAST, but picks the window through TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DIASO").Capturado Then
                _CONCEPTOS("DIASO").Total = _CONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If

                    ' This table is keyed by the columns cve146 (worker) and fha194 (date) instead
                    ' of CLAVE_TRABAJADOR and FECHA.
                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Dim dr() As DataRow = gdtFALTAS.Select(_SQL)

                    _DIAS = dr.Length

                    ' The cap depends on the worker's payroll type rather than on the period
                    ' category: payroll type "1" holds at most 6 days.
                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then
                        _DIAS = 6
                    End If

                    _CONCEPTOS("DIASO").Cap1 = _DIAS
                    _CONCEPTOS("DIASO").Total = _DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'P' rows in gdtFALTAS for DIASP, with the same window, the 6-day cap for payroll
    ''' type "1", and Cap1 and Total both written.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DIASP").Capturado Then
                _CONCEPTOS("DIASP").Total = _CONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If

                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Dim dr() As DataRow = gdtFALTAS.Select(_SQL)

                    _DIAS = dr.Length

                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then
                        _DIAS = 6
                    End If

                    _CONCEPTOS("DIASP").Cap1 = _DIAS
                    _CONCEPTOS("DIASP").Total = _DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'R' rows in gdtFALTAS for DIASR by the same rules as DIASP.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DIASR").Capturado Then
                _CONCEPTOS("DIASR").Total = _CONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If

                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Dim dr() As DataRow = gdtFALTAS.Select(_SQL)

                    _DIAS = dr.Length

                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then
                        _DIAS = 6
                    End If


                    _CONCEPTOS("DIASR").Cap1 = _DIAS
                    _CONCEPTOS("DIASR").Total = _DIAS

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'S' rows in gdtFALTAS for DIASS by the same rules as DIASP.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DIASS").Capturado Then
                _CONCEPTOS("DIASS").Total = _CONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If

                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Dim dr() As DataRow = gdtFALTAS.Select(_SQL)

                    _DIAS = dr.Length

                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then
                        _DIAS = 6
                    End If

                    _CONCEPTOS("DIASS").Cap1 = _DIAS
                    _CONCEPTOS("DIASS").Total = _DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the five absence concepts into DAUS, so it must run after DIASF, DIASO, DIASP, DIASR
    ''' and DIASS are set. It has no capture check, so any DAUS value is overwritten whenever
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim _Desde, _Hasta As Date


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _Desde = _PERIODO.FechaCorteInicial
                    _Hasta = _PERIODO.FechaCorteFinal
                Else
                    _Desde = _PERIODO.FechaInicial
                    _Hasta = _PERIODO.FechaFinal
                End If

                If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                    _Desde = _TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. A captured counter can therefore
                ' contribute different amounts to each: its Cap1 as captured, and its Total as
                ' copied from that Cap1.
                _CONCEPTOS("DAUS").Cap1 = _CONCEPTOS("DIASF").Cap1 + _CONCEPTOS("DIASO").Cap1 + _CONCEPTOS("DIASP").Cap1 + _CONCEPTOS("DIASR").Cap1 + _CONCEPTOS("DIASS").Cap1


                ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS Total of 4.
                _CONCEPTOS("DAUS").Total = _CONCEPTOS("DIASF").Total + _CONCEPTOS("DIASO").Total + _CONCEPTOS("DIASP").Total + _CONCEPTOS("DIASR").Total + _CONCEPTOS("DIASS").Total

            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'C' rows in gdtAUSENTISMOSc for DIASC. Unlike the absence counters, it writes
    ''' only Total and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DIASC").Capturado Then
                _CONCEPTOS("DIASC").Total = _CONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If


                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' This count comes from gdtAUSENTISMOSc, not gdtFALTAS, although the filter
                    ' uses the same column names.
                    Dim dr() As DataRow = gdtAUSENTISMOSc.Select(_SQL)

                    _DIAS = dr.Length

                    _CONCEPTOS("DIASC").Total = _DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'D' rows in gdtAUSENTISMOSc into the DDESC Total, with no cap, using the usual
    ''' capture and PagoVigencia rules.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DDESC").Capturado Then
                _CONCEPTOS("DDESC").Total = _CONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If

                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dim dr() As DataRow = gdtAUSENTISMOSc.Select(_SQL)

                    _DIAS = dr.Length

                    _CONCEPTOS("DDESC").Total = _DIAS
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the 'X' rows in gdtAUSENTISMOSc into the DIASX Total, with no cap, using the usual
    ''' capture and PagoVigencia rules.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DIASX").Capturado Then
                _CONCEPTOS("DIASX").Total = _CONCEPTOS("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim _Desde, _Hasta As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _Desde = _PERIODO.FechaCorteInicial
                        _Hasta = _PERIODO.FechaCorteFinal
                    Else
                        _Desde = _PERIODO.FechaInicial
                        _Hasta = _PERIODO.FechaFinal
                    End If

                    If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                        _Desde = _TRABAJADOR.FechaUltimoMov
                    End If

                    Dim _SQL As String = "(cve146='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(_Desde, "dd/MM/yyyy") & "' and fha194<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Dim dr() As DataRow = gdtAUSENTISMOSc.Select(_SQL)

                    _DIAS = dr.Length

                    _CONCEPTOS("DIASX").Total = _DIAS
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES into the DVAC Total. This counter runs whatever the
    ''' value of PagoVigencia and chooses its window through TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _DIAS As Integer = 0

            If _CONCEPTOS("DVAC").Capturado Then
                _CONCEPTOS("DVAC").Total = _CONCEPTOS("DVAC").Cap1
            Else

                Dim _Desde, _Hasta As Date


                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    _Desde = _PERIODO.FechaCorteInicial
                    _Hasta = _PERIODO.FechaCorteFinal
                Else
                    _Desde = _PERIODO.FechaInicial
                    _Hasta = _PERIODO.FechaFinal
                End If

                If _TRABAJADOR.FechaUltimoMov >= _Desde And _TRABAJADOR.FechaUltimoMov <= _Hasta Then
                    _Desde = _TRABAJADOR.FechaUltimoMov
                End If

                ' Vacation rows are matched on CLAVE_AUSENTISMO 'V' rather than on a tipo column.
                Dim _SQL As String = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(_Desde, "dd/MM/yyyy") & "' and FECHA<='" & Format(_Hasta, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dim dr() As DataRow = gdtVACACIONES.Select(_SQL)

                _DIAS = dr.Length

                _CONCEPTOS("DVAC").Total = _DIAS

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days, DNOM, from the worker's worked days, then subtracts vacations,
    ''' paid leave and every absence concept. It must run after all of those concepts are filled.
    ''' DNOM never ends below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _PERIODO As CLS_PERIODO
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim _Descontar As Double = 0
        Dim _Descontar1 As Double = 0
        Dim _DiasNomina As Double = 0

        Try

            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS


            ' A captured DNOM is also copied into DVIG, so the two stay equal.
            If _CONCEPTOS("DNOM").Capturado Then
                _CONCEPTOS("DNOM").Total = _CONCEPTOS("DNOM").Cap1
                _CONCEPTOS("DVIG").Total = _CONCEPTOS("DNOM").Cap1
            Else

                ' With DVIG captured and DNOM not captured, DNOM takes DVIG's Total.
                If _CONCEPTOS("DVIG").Capturado Then
                    _CONCEPTOS("DNOM").Total = _CONCEPTOS("DVIG").Total
                Else

                    ' With PagoVigencia "SI", only vacations are removed from the worked days, and
                    ' SEPD is added. The two discount variables are still zero on this branch, so
                    ' DNOM = DiasTrabajados - DVAC + SEPD.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        _CONCEPTOS("DNOM").Total = _TRABAJADOR.DiasTrabajados - _CONCEPTOS("DVAC").Total
                        _DiasNomina = _CONCEPTOS("DNOM").Total


                        _CONCEPTOS("DNOM").Total = _DiasNomina - (_Descontar + _Descontar1) + _CONCEPTOS("SEPD").Total


                    Else
                        ' Otherwise SEPD is added to the worked days before anything is
                        ' subtracted.
                        _DiasNomina = _TRABAJADOR.DiasTrabajados + _CONCEPTOS("SEPD").Total

                        ' Vacations and paid leave are subtracted first.
                        _Descontar = _CONCEPTOS("DVAC").Total + _CONCEPTOS("DIASC").Total


                        _Descontar1 = _CONCEPTOS("DIASF").Total + _CONCEPTOS("DINCAP").Total + _CONCEPTOS("DIASM").Total + _CONCEPTOS("DIAST").Total + _CONCEPTOS("DIASO").Total + _CONCEPTOS("DIASP").Total + _CONCEPTOS("DIASR").Total + _CONCEPTOS("DIASS").Total


                        ' Example: 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12 at this
                        ' point. A negative result is raised to 0 before the absences are
                        ' subtracted.
                        _CONCEPTOS("DNOM").Total = _DiasNomina - _Descontar
                        If _CONCEPTOS("DNOM").Total < 0 Then _CONCEPTOS("DNOM").Total = 0

                        ' Each absence Total is copied into its Cap1, so the DAUS Cap1 built next
                        ' equals the DAUS Total.
                        _CONCEPTOS("DIASF").Cap1 = _CONCEPTOS("DIASF").Total
                        _CONCEPTOS("DINCAP").Cap1 = _CONCEPTOS("DINCAP").Total
                        _CONCEPTOS("DIASM").Cap1 = _CONCEPTOS("DIASM").Total
                        _CONCEPTOS("DIAST").Cap1 = _CONCEPTOS("DIAST").Total
                        _CONCEPTOS("DIASO").Cap1 = _CONCEPTOS("DIASO").Total
                        _CONCEPTOS("DIASP").Cap1 = _CONCEPTOS("DIASP").Total
                        _CONCEPTOS("DIASR").Cap1 = _CONCEPTOS("DIASR").Total
                        _CONCEPTOS("DIASS").Cap1 = _CONCEPTOS("DIASS").Total

                        ' This DAUS includes DINCAP and DIASM, which c_DAUS_DiasDeAusentismos does
                        ' not sum, so calling that method afterwards would overwrite these values.
                        _CONCEPTOS("DAUS").Cap1 = _CONCEPTOS("DINCAP").Cap1 + _CONCEPTOS("DIASM").Cap1 + _CONCEPTOS("DIAST").Cap1 + _CONCEPTOS("DIASF").Cap1 + _CONCEPTOS("DIASO").Cap1 + _CONCEPTOS("DIASP").Cap1 + _CONCEPTOS("DIASR").Cap1 + _CONCEPTOS("DIASS").Cap1


                        _CONCEPTOS("DAUS").Total = _CONCEPTOS("DINCAP").Total + _CONCEPTOS("DIASM").Total + _CONCEPTOS("DIAST").Total + _CONCEPTOS("DIASF").Total + _CONCEPTOS("DIASO").Total + _CONCEPTOS("DIASP").Total + _CONCEPTOS("DIASR").Total + _CONCEPTOS("DIASS").Total

                        _CONCEPTOS("DAUS").Total = _CONCEPTOS("DIASF").Total + _CONCEPTOS("DINCAP").Total + _CONCEPTOS("DIASM").Total + _CONCEPTOS("DIAST").Total + _CONCEPTOS("DIASO").Total + _CONCEPTOS("DIASP").Total + _CONCEPTOS("DIASR").Total + _CONCEPTOS("DIASS").Total
                        ' Continuing the example: DIASF 1 and DIAST 2 with no other absences give
                        ' a DAUS of 3, so DNOM goes from 12 to 9.
                        _CONCEPTOS("DNOM").Total = _CONCEPTOS("DNOM").Total - _CONCEPTOS("DAUS").Total

                    End If
                End If
            End If

            ' Applies to every branch, including captured values: a negative DNOM is stored as 0.
            If _CONCEPTOS("DNOM").Total < 0 Then _CONCEPTOS("DNOM").Total = 0


        Catch ex As Exception
            ' The message includes the worker key to show which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & _TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Adds the Total of every perception concept listed in gPARAMS02.ConceptosPrevisionSocial to
    ''' concept 49. The exempt part, EX49, is then capped at a daily base times the payable days, so
    ''' it must run after DNOM.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _PERIODO As CLS_PERIODO
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try


            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS

            ' Payable days are DNOM plus DPEND.
            Dim _Dias As Integer = _CONCEPTOS("DNOM").Total + _CONCEPTOS("DPEND").Total
            ' AplicaUma "SI" on concept 49 uses the daily UMA as the base; any other value uses
            ' the minimum wage.
            Dim _Base As Double = IIf(_CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim _Importe As Double = _Base * _Dias
            ' The cap drops its fractional part. For example, a base of 100.5 over 9 days gives
            ' 904.5, which becomes 904.
            _Importe = Decimal.Truncate(_Importe)


            ' A concept matches when its trimmed key followed by a comma appears in the parameter
            ' list and its type is "P". Matches are added to whatever Total concept 49 already
            ' holds.
            For Each _Concepto As CLS_CONCEPTO In mCONCEPTOS
                Dim _Text As String = _Concepto.Clave.Trim & ","
                If InStr(gPARAMS02.ConceptosPrevisionSocial, _Text) > 0 And _Concepto.TipoConcepto.Trim = "P" Then
                    _CONCEPTOS("49").Total += (_Concepto.Total)
                End If
            Next

            ' EX49 receives the 49 total, up to the base times the payable days.
            _CONCEPTOS("EX49").Total = _CONCEPTOS("49").Total
            ' Example: a 49 Total of 1200 against a cap of 904 gives an EX49 of 904. A Total of
            ' 500 stays 500.
            If _CONCEPTOS("EX49").Total > _Importe Then _CONCEPTOS("EX49").Total = _Importe

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DVAC Total from a captured value or from the worker's vacation days. It also writes
    ''' DVAC, so whichever of this method and c_DVAC_DiasDeVacaciones runs later decides the value
    ''' DNOM reads.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim _DiasDescanso As Integer
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _PERIODO As CLS_PERIODO
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim _DiasCotizar As Integer = 0

        Try


            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS

            ' A captured DVAC whose Cap1 is 0 leaves Total untouched instead of zeroing it.
            If _CONCEPTOS("DVAC").Capturado Then
                If _CONCEPTOS("DVAC").Cap1 <> 0 Then
                    _CONCEPTOS("DVAC").Total = _CONCEPTOS("DVAC").Cap1
                End If

            Else
                ' A worker with zero or negative DiasVacaciones leaves the DVAC Total unchanged.
                _DiasDescanso = _TRABAJADOR.DiasVacaciones

                If _DiasDescanso > 0 Then
                    _CONCEPTOS("DVAC").Total = _DiasDescanso
                End If
            End If

        Catch ex As Exception
            ' Shows the error with its own label and leaves DVAC as it was before the failure.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
