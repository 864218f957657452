' Computes a worker's day-count and exemption concepts for one payroll period and writes each
' result into the shared concept collection by key. The per-type day counts take a date window
' from the period, moved forward to the worker's last movement date, and count matching rows in
' global absence and vacation tables filtered by worker key and type code. The aggregate methods
' read those totals: DVIG and DNOM subtract vacation, permission and absence days from days
' worked, SEPD takes a sixth of DNOM or DVIG, and DAUS sums the absence concepts. DNOM reads
' SEPD's total and SEPD reads DNOM's, so results depend on the order the caller runs them in. A
' concept marked as captured keeps its captured value (Cap1) as its total instead of being
' calculated, and errors are shown in a message box rather than rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.CONSTANTES
Imports LORVAVEX.ZALBENO.MODELO



Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts suspension days (type 'S' rows in gdtFALTAS) for the worker within the period window.
    ''' The function's own return value is never set; the result is left in CONCEPTOS("DIASS").
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            ' A captured value wins: its Cap1 becomes the total and no table lookup happens.
            If CONCEPTOS("DIASS").Capturado = True Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else

                ' With PagoVigencia other than "NO", nothing is written here, so DIASS keeps
                ' whatever total it already held.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FilterAbs As String
                    Dim rowsAbs() As DataRow
                    Dim FECHASIMSS As DateTime
                    Dim FECHAFINALIMSS As DateTime

                    ' Setting "A" uses the period's cut-off dates for absences; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHASIMSS = PERIODO.FechaCorteInicial
                        FECHAFINALIMSS = PERIODO.FechaCorteFinal
                    Else
                        FECHASIMSS = PERIODO.FechaInicial
                        FECHAFINALIMSS = PERIODO.FechaFinal
                    End If


                    ' A last movement inside the window moves its start forward. Example: window
                    ' 01/03 to 15/03 and last movement 10/03 gives 10/03 to 15/03, so earlier rows
                    ' are not counted. Both bounds are inclusive.
                    If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                        FECHASIMSS = TRABAJADOR.FechaUltimoMov
                    End If


                    ' Selects this worker's rows (key trimmed) whose fha194 lies between the two
                    ' dates, of type 'S'. The dates are written as dd/MM/yyyy text in quotes, so
                    ' how they compare depends on the column type of fha194.
                    FilterAbs = "(" &
                    "cve146" & "='" & TRABAJADOR.Clave.Trim & "') and " & "(" &
                    "fha194" &
                    ">=" & "'" & Format$(FECHASIMSS, "dd/MM/yyyy") &
                    "' and " & "fha194" &
                    "<=" & "'" &
                    Format$(FECHAFINALIMSS, "dd/MM/yyyy") & "')" & " and (tipo ='S')"


                    ' Each matching row counts as one day, so the result is a row count, not a sum
                    ' of a column.
                    rowsAbs = gdtFALTAS.Select(FilterAbs)
                    ABS = rowsAbs.Length

                    ' For payroll type "1" the count is capped at 6. Example: 8 matching rows give
                    ' 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And ABS > 6 Then ABS = 6
                    ' Cap1 is set as well as Total because c_DAUS_DiasDeAusentismos sums the Cap1
                    ' values of the absence concepts.
                    CONCEPTOS("DIASS").Cap1 = ABS
                    CONCEPTOS("DIASS").Total = ABS

                End If
            End If


        Catch ex As Exception
            ' The exception is swallowed after the message, so DIASS may stay unchanged and the
            ' calling sequence continues.
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the DAUS absence total from five absence concepts, only when PagoVigencia is "NO".
    ''' Those concepts must already be calculated, or their earlier values are summed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            ' The date window computed in this block does not feed the sums below.
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHASIMSS As DateTime
                Dim FECHAFINALIMSS As DateTime


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHASIMSS = PERIODO.FechaCorteInicial
                    FECHAFINALIMSS = PERIODO.FechaCorteFinal
                Else
                    FECHASIMSS = PERIODO.FechaInicial
                    FECHAFINALIMSS = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                    FECHASIMSS = TRABAJADOR.FechaUltimoMov
                End If


                ' Cap1 and Total are summed separately from DIASF, DIASO, DIASP, DIASR and DIASS.
                ' c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia later overwrite DAUS with an
                ' eight-concept sum.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts special permission days (type 'PE') from the worker's own absence table instead of a
    ''' global one. Only DPE's Total is set, never its Cap1.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim ABS As Integer = 0


        Try

            ' A captured value wins: its Cap1 becomes the total and no lookup happens.
            If CONCEPTOS("DPE").Capturado = True Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
            Else

                ' When GetAusentismos returns Nothing, ABS stays 0 and DPE gets a total of 0.
                Dim dtAusentismos As System.Data.DataTable = TRABAJADOR.GetAusentismos()
                Dim Filter As String
                Dim rows() As DataRow

                If dtAusentismos IsNot Nothing Then
                    ' Dates here are #MM/dd/yyyy# literals, unlike the quoted dd/MM/yyyy text the
                    ' other counts use. The window is always the plain period dates, with no
                    ' cut-off setting and no last-movement adjustment.
                    Filter = "(fecha_ausentismo>=#" & Format$(PERIODO.FechaInicial, "MM/dd/yyyy") & "#)" _
                            & " AND (fecha_ausentismo<=#" & Format$(PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" _
                             & " AND (tipo_ausentismo IN ('PE'))"


                    rows = dtAusentismos.Select(Filter)
                    ABS = rows.Length

                End If

                ' Runs whether or not a table was found, so an absent table resets DPE to 0.
                CONCEPTOS("DPE").Total = ABS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-permission days as type 'C' rows in gdtAUSENTISMOSc, using the same window rules
    ''' as c_DIASS_DiasSuspendido but with no cap. Only Total is written.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            If CONCEPTOS("DIASC").Capturado = True Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FilterAbs As String
                    Dim rowsAbs() As DataRow
                    Dim FECHASIMSS As DateTime
                    Dim FECHAFINALIMSS As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHASIMSS = PERIODO.FechaCorteInicial
                        FECHAFINALIMSS = PERIODO.FechaCorteFinal
                    Else
                        FECHASIMSS = PERIODO.FechaInicial
                        FECHAFINALIMSS = PERIODO.FechaFinal

                    End If


                    If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                        FECHASIMSS = TRABAJADOR.FechaUltimoMov
                    End If


                    ' Same worker-and-date filter shape as the suspension count, with type 'C'.
                    FilterAbs = "(" & "cve146" & "='" & TRABAJADOR.Clave.Trim & "') and " & "(" _
                    & "fha194" & ">=" & "'" & Format$(FECHASIMSS, "dd/MM/yyyy") & "' and " & "fha194" & "<=" & "'" & Format$(FECHAFINALIMSS, "dd/MM/yyyy") & "')" & " and (tipo ='C')"

                    ' Reads gdtAUSENTISMOSc, not gdtFALTAS, so these days must be loaded in that
                    ' table.
                    rowsAbs = gdtAUSENTISMOSc.Select(FilterAbs)
                    ABS = rowsAbs.Length

                    ' DIASC.Total is subtracted from days worked by both c_DVIG_DiasTrabajados and
                    ' c_DNOM_DiasDeNomina.
                    CONCEPTOS("DIASC").Total = ABS
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days as type 'D' rows in gdtAUSENTISMOSc, under the same capture, PagoVigencia
    ''' and window rules as the paid-permission count.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FilterAbs As String
                    Dim rowsAbs() As DataRow
                    Dim FECHASIMSS As DateTime
                    Dim FECHAFINALIMSS As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHASIMSS = PERIODO.FechaCorteInicial
                        FECHAFINALIMSS = PERIODO.FechaCorteFinal
                    Else
                        FECHASIMSS = PERIODO.FechaInicial
                        FECHAFINALIMSS = PERIODO.FechaFinal

                    End If


                    If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                        FECHASIMSS = TRABAJADOR.FechaUltimoMov
                    End If


                    ' Only the type code differs from the other gdtAUSENTISMOSc filters.
                    FilterAbs = "(" & "cve146" & "='" & TRABAJADOR.Clave.Trim & "') and " & "(" _
                    & "fha194" & ">=" & "'" & Format$(FECHASIMSS, "dd/MM/yyyy") & "' and " & "fha194" & "<=" & "'" & Format$(FECHAFINALIMSS, "dd/MM/yyyy") & "')" & " and (tipo ='D')"

                    rowsAbs = gdtAUSENTISMOSc.Select(FilterAbs)
                    ABS = rowsAbs.Length

                    CONCEPTOS("DDESC").Total = ABS
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest-for-vacation days as type 'X' rows in gdtAUSENTISMOSc, with the same capture,
    ''' PagoVigencia and window rules as the other gdtAUSENTISMOSc counts.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            If CONCEPTOS("DIASX").Capturado = True Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FilterAbs As String
                    Dim rowsAbs() As DataRow
                    Dim FECHASIMSS As DateTime
                    Dim FECHAFINALIMSS As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHASIMSS = PERIODO.FechaCorteInicial
                        FECHAFINALIMSS = PERIODO.FechaCorteFinal
                    Else
                        FECHASIMSS = PERIODO.FechaInicial
                        FECHAFINALIMSS = PERIODO.FechaFinal

                    End If


                    If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                        FECHASIMSS = TRABAJADOR.FechaUltimoMov
                    End If


                    ' Only the type code 'X' distinguishes this filter.
                    FilterAbs = "(" & "cve146" & "='" & TRABAJADOR.Clave.Trim & "') and " & "(" _
                    & "fha194" & ">=" & "'" & Format$(FECHASIMSS, "dd/MM/yyyy") & "' and " & "fha194" & "<=" & "'" & Format$(FECHAFINALIMSS, "dd/MM/yyyy") & "')" & " and (tipo ='X')"

                    rowsAbs = gdtAUSENTISMOSc.Select(FilterAbs)
                    ABS = rowsAbs.Length

                    CONCEPTOS("DIASX").Total = ABS
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts vacation days in gdtVACACIONES. Unlike the absence counts it runs whatever
    ''' PagoVigencia holds, and it takes its window from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            ' A captured value wins: its Cap1 becomes the total and no lookup happens.
            If CONCEPTOS("DVAC").Capturado = True Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else

                Dim FilterAbs As String
                Dim rowsAbs() As DataRow
                Dim FECHASIMSS As DateTime
                Dim FECHAFINALIMSS As DateTime


                ' "A" uses cut-off dates; any other value uses the period dates, before the same
                ' last-movement adjustment.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FECHASIMSS = PERIODO.FechaCorteInicial
                    FECHAFINALIMSS = PERIODO.FechaCorteFinal
                Else
                    FECHASIMSS = PERIODO.FechaInicial
                    FECHAFINALIMSS = PERIODO.FechaFinal

                End If


                If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                    FECHASIMSS = TRABAJADOR.FechaUltimoMov
                End If

                ' This table uses the columns CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO, with
                ' code 'V'. Each matching row is one day.
                FilterAbs = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " & "(FECHA" &
                ">=" & "'" & Format$(FECHASIMSS, "dd/MM/yyyy") & "' and FECHA" &
                "<=" & "'" & Format$(FECHAFINALIMSS, "dd/MM/yyyy") & "')" & " and (CLAVE_AUSENTISMO ='V')"

                rowsAbs = gdtVACACIONES.Select(FilterAbs)
                ABS = rowsAbs.Length

                CONCEPTOS("DVAC").Total = ABS

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts advance vacation days in gdtVACACIONESANTI and stores the count in both Cap1 and
    ''' Total. c_SEPVA_SepDiaVacAnticipadas derives its value from this total.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ABS As Integer = 0

            If CONCEPTOS("DVAA").Capturado = True Then
                CONCEPTOS("DVAA").Total = CONCEPTOS("DVAA").Cap1
            Else

                Dim FilterAbs As String
                Dim rowsAbs() As DataRow
                Dim FECHASIMSS As DateTime
                Dim FECHAFINALIMSS As DateTime


                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FECHASIMSS = PERIODO.FechaCorteInicial
                    FECHAFINALIMSS = PERIODO.FechaCorteFinal
                Else
                    FECHASIMSS = PERIODO.FechaInicial
                    FECHAFINALIMSS = PERIODO.FechaFinal

                End If


                If TRABAJADOR.FechaUltimoMov >= FECHASIMSS And TRABAJADOR.FechaUltimoMov <= FECHAFINALIMSS Then
                    FECHASIMSS = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter has no date condition, so every 'V' row for the worker in
                ' gdtVACACIONESANTI is counted, whatever the period window.
                FilterAbs = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and " & "(" _
                & "CLAVE_AUSENTISMO" & " ='" & "V" & "')"

                rowsAbs = gdtVACACIONESANTI.Select(FilterAbs)
                ABS = rowsAbs.Length

                CONCEPTOS("DVAA").Cap1 = ABS
                CONCEPTOS("DVAA").Total = ABS

            End If


        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives worked days (DVIG) from the worker's days worked minus vacation, paid-permission and
    ''' DPXP days. These three concepts must be filled before the call.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL As Double = 0
        Dim TOTAL1 As Double = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else

                ' TOTAL is what gets subtracted. TOTAL1, the five-concept absence sum, is only
                ' used for the fortnightly test below.
                TOTAL = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                TOTAL1 = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                ' Example: 15 days worked, DVAC 2, DIASC 1, DPXP 0 gives 12.
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - TOTAL

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period category starting with "Q", when the five absence concepts
                    ' reach 15 days or more, DVIG is set to 15 rather than reduced.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And TOTAL1 >= 15 Then

                        CONCEPTOS("DVIG").Total = 15
                    ElseIf Mid(PERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza = True And PERIODO.IsMesFin And PERIODO.Dias = 16 Then
                        CONCEPTOS("DVIG").Total -= 1
                    End If
                End If

                ' Clamps at 0, so absences larger than days worked never give a negative count.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM). A captured DNOM or DVIG takes precedence; otherwise the value
    ''' is computed according to PagoVigencia, and the result is always clamped at 0 at the end.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL As Double = 0
        Dim TOTAL1 As Double = 0
        Dim DIAS_DNOM As Double = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ' A captured DNOM also overwrites DVIG's total, keeping the two equal.
            If CONCEPTOS("DNOM").Capturado = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else

                ' A captured DVIG is copied as is, with no subtraction.
                If CONCEPTOS("DVIG").Capturado = True Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    ' Only the exact text "SI" takes this path; any other value, not just "NO",
                    ' takes the Else branch.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total


                        DIAS_DNOM = CONCEPTOS("DNOM").Total
                        ' TOTAL and TOTAL1 are still 0 here, so this only adds SEPD. Example: 15
                        ' worked, DVAC 3, SEPD 2 gives 12, then 14. SEPD must already hold a
                        ' value, which c_SEPD_SeptimoDia computes from DNOM.
                        CONCEPTOS("DNOM").Total = DIAS_DNOM - (TOTAL + TOTAL1) + CONCEPTOS("SEPD").Total

                    Else

                        ' The seventh-day total is added to days worked before any subtraction.
                        DIAS_DNOM = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total

                        TOTAL = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        TOTAL1 = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                        ' The first clamp happens before the absence subtraction, so the final
                        ' clamp below is still needed.
                        CONCEPTOS("DNOM").Total = DIAS_DNOM - TOTAL
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                        ' Copies each absence total into its Cap1, so captured and calculated
                        ' values match for later readers of Cap1.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' DAUS is rebuilt from eight concepts, including DINCAP, DIASM and DIAST.
                        ' This replaces whatever c_DAUS_DiasDeAusentismos stored from five.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        ' Example: 15 worked, SEPD 2.5, DVAC 2, DIASC 0, DAUS 3 gives 17.5 - 2 =
                        ' 15.5, then 12.5.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If

            End If

            ' Applies to every branch, including captured values, so DNOM is never negative after
            ' this method.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes seventh-day pay days (SEPD) as one sixth of DNOM or DVIG. It then refreshes the
    ''' DAUS total when PagoVigencia is "NO".
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SEP As Object

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("SEPD").Capturado = True Then
                CONCEPTOS("SEPD").Total = CONCEPTOS("SEPD").Cap1
            Else


                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Example: DNOM 12 gives 2. DNOM must already be computed, while DNOM itself
                    ' adds SEPD, so call order decides which value each sees.
                    SEP = CONCEPTOS("DNOM").Total / 6

                Else
                    SEP = CONCEPTOS("DVIG").Total / 6
                End If

                CONCEPTOS("SEPD").Cap1 = SEP
                CONCEPTOS("SEPD").Total = SEP

                ' Seven-day periods get no seventh day; both Cap1 and Total are zeroed after the
                ' division.
                If PERIODO.Dias = 7 Then
                    CONCEPTOS("SEPD").Cap1 = 0
                    CONCEPTOS("SEPD").Total = 0

                End If

            End If

            ' Runs even when SEPD was captured. It updates only DAUS.Total with the eight-concept
            ' sum and leaves DAUS.Cap1 as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Seventh day for advance vacations: one sixth of DVAA's total. Example: 6 days gives 1.
    ''' Unlike SEPD, there is no zeroing for seven-day periods.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("SEPVA").Capturado = True Then
                CONCEPTOS("SEPVA").Total = CONCEPTOS("SEPVA").Cap1
            Else

                ' c_DVAA_DiasDeVacAnticipadas must run first, or an earlier DVAA total is used.
                CONCEPTOS("SEPVA").Total = CONCEPTOS("DVAA").Total / 6
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the totals of the perceptions listed in gPARAMS02.ConceptosPrevisionSocial into concept
    ''' "49", then mirrors the sum into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ConceptosSocial As CLS_CONCEPTO
        Dim ConceptosPrevision As String

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' "49".Total is not reset before this loop, so the sum adds to whatever value it
            ' already had.
            For Each ConceptosSocial In mCONCEPTOS
                ConceptosPrevision = "," & ConceptosSocial.Clave.Trim & ","
                ' Each key in ConceptosPrevisionSocial is matched whole. Only perceptions (type
                ' "P") are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", ConceptosPrevision) > 0 And ConceptosSocial.TipoConcepto.Trim = "P" Then
                    ' Example: list "01, 05" and perceptions 01 = 100 and 05 = 50 add 150.
                    CONCEPTOS("49").Total += ConceptosSocial.Total
                End If

            Next

            ' EX49 receives the same amount, so the whole social-provision sum counts as exempt.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the exempt parts of perception concepts into EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim EXENTOS As CLS_CONCEPTO
        Dim mCANTIDADEXENTA As Double

        Try

            mCANTIDADEXENTA = 0
            For Each EXENTOS In mCONCEPTOS
                ' And binds tighter than Or, so the test is (perception with a non-zero total) or
                ' key "49". Concept 49's exempt amount is therefore added whatever its type or
                ' total.
                If EXENTOS.TipoConcepto.Trim = "P" And EXENTOS.Total <> 0 Or EXENTOS.Clave.Trim = "49" Then
                    mCANTIDADEXENTA += EXENTOS.Exento
                End If

            Next

            ' The sum starts at 0 on each call, so EXEN is replaced, not accumulated.
            mCONCEPTOS("EXEN").Total = mCANTIDADEXENTA
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits the EXEN total by the FactorSubcidio percentage into EXDED and EXNDE.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPORCIENTO_SUBSIDIO As Double
        Dim mGRAVAR As Double
        Dim mNOGRAVABLE As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CONCEPTOS = mCONCEPTOS

            ' With a factor of 0 nothing is written, so EXDED and EXNDE keep their previous
            ' values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                mPORCIENTO_SUBSIDIO = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 and factor 30 give 300 to EXDED and 700 to EXNDE. The two
                ' always add back to EXEN.
                mGRAVAR = CONCEPTOS("EXEN").Total * mPORCIENTO_SUBSIDIO
                mNOGRAVABLE = CONCEPTOS("EXEN").Total - mGRAVAR
                CONCEPTOS("EXDED").Total = mGRAVAR
                CONCEPTOS("EXNDE").Total = mNOGRAVABLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' All the work is in GENERA_PERCEPCION_GRAVADA_. This wrapper passes the same three arguments
    ''' and reports any exception under its own name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


End Class
End Namespace
