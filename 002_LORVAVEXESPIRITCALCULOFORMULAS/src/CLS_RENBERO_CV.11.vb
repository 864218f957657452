' Works out the day-count payroll concepts for one worker in one period and stores them in the
' concept collection's Cap1 and Total fields. The absence methods count rows for the worker inside
' a date window in shared tables: gdtFALTAS, gdtAUSENTISMOSc and gdtVACACIONES. Each of them first
' checks whether the concept was captured by hand, and a captured value always takes priority. The
' aggregate methods (DAUS, DNOM, DVIG and concept 49) read totals that other concepts already
' hold, so the counting methods must run before them. Global settings in gPARAMS02 choose the
' branches, including whether pay follows the validity period and which date window is used.
Imports CONTPAQ.Conceptos
Imports System.Data.Odbc

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's absence rows of type "O" in gdtFALTAS and stores the count in both Cap1
    ''' and Total of DIASO. A captured value bypasses the count. When PagoVigencia is not "NO", the
    ''' concept is left as it is.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        ' A hand-captured concept keeps its typed amount: Total simply mirrors
                        ' Cap1, and the table is not queried at all.
                        If .Item("DIASO").Capturado = True Then
                            .Item("DIASO").Total = .Item("DIASO").Cap1
                        Else
                            ' Counting happens only when pay does not follow validity. With any
                            ' other setting, DIASO keeps whatever Total it already had.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date
                                ' A setting of "A" makes the count use the period's cut-off dates;
                                ' any other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that day instead. For example, with a window from
                                ' day 1 to day 15 and a last movement on day 10, only days 10 to
                                ' 15 are counted. A movement outside the window leaves the start
                                ' unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Builds a DataTable.Select filter expression. Doubling any single
                                ' quote keeps the worker key inside its string literal. Both date
                                ' bounds are inclusive, and the dates are written as text in
                                ' day/month/year order.
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "O" & "')"
                                ' Every matching row counts as one day, so duplicate rows for the
                                ' same day are counted twice. No match gives 0, which still
                                ' overwrites the concept.
                                xDiasAusentismoOtros = gdtFALTAS.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                ' For payroll type "1" the count is capped at six. For example,
                                ' eight matching rows give 6, and five rows stay 5. Other payroll
                                ' types are not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasTrabajados > 6 Then
                                    DiasTrabajados = 6
                                End If
                                ' Both fields are written because c_DAUS_DiasDeAusentismos sums
                                ' Cap1 and Total separately, and c_DNOM_DiasDeNomina reads Total.
                                .Item("DIASO").Cap1 = DiasTrabajados
                                .Item("DIASO").Total = DiasTrabajados

                            End If
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            ' Any exception is shown to the user and then swallowed. The concept keeps whatever
            ' values were assigned before the failure, and the caller gets no error signal.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the DIASO calculation, but counts gdtFALTAS rows of type "P" into
    ''' DIASP. It uses the same window rules and the same cap of six for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DIASP").Capturado = True Then
                            .Item("DIASP").Total = .Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The only difference from the other gdtFALTAS counts is the type
                                ' letter "P" in the last clause.
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "P" & "')"
                                xDiasAusentismoOtros = gdtFALTAS.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasTrabajados > 6 Then
                                    DiasTrabajados = 6
                                End If
                                .Item("DIASP").Cap1 = DiasTrabajados
                                .Item("DIASP").Total = DiasTrabajados

                            End If
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as the DIASO calculation, but counts gdtFALTAS rows of type "R" into
    ''' DIASR. It has the same captured-value override, window and cap of six.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DIASR").Capturado = True Then
                            .Item("DIASR").Total = .Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then


                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The type letter "R" selects only these rows. The worker key and
                                ' date bounds are built exactly as in the other counts.
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "R" & "')"
                                xDiasAusentismoOtros = gdtFALTAS.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasTrabajados > 6 Then
                                    DiasTrabajados = 6
                                End If
                                .Item("DIASR").Cap1 = DiasTrabajados
                                .Item("DIASR").Total = DiasTrabajados
                            End If
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as the DIASO calculation, but counts gdtFALTAS rows of type "S" into
    ''' DIASS. It has the same window and the same cap of six for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DIASS").Capturado = True Then
                            .Item("DIASS").Total = .Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then


                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The type letter "S" is the only part of this filter that differs
                                ' from the DIASO, DIASP and DIASR filters.
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "S" & "')"
                                xDiasAusentismoOtros = gdtFALTAS.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasTrabajados > 6 Then
                                    DiasTrabajados = 6
                                End If
                                .Item("DIASS").Cap1 = DiasTrabajados
                                .Item("DIASS").Total = DiasTrabajados
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the five gdtFALTAS-based concepts into DAUS when PagoVigencia is "NO". DAUS has no
    ''' captured-value check, so its values are always recomputed in that mode. With any other
    ''' setting, DAUS is left untouched.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim xSql As String
                            Dim xDiasAusentismoOtros() As DataRow
                            Dim ldtInicio As Date
                            Dim ldtFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ldtInicio = mPERIODO.FechaCorteInicial
                                ldtFin = mPERIODO.FechaCorteFinal
                            Else
                                ldtInicio = mPERIODO.FechaInicial
                                ldtFin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                ldtInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Cap1 and Total are summed separately, from the values left by the
                            ' DIASF, DIASO, DIASP, DIASR and DIASS calculations, so those must run
                            ' first. For example, 2 + 1 + 0 + 1 + 0 gives 4.
                            .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type "C" rows in gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS counts, it writes
    ''' only Total and applies no cap of six. This means Cap1 keeps its previous value when the
    ''' concept is not captured.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DIASC").Capturado = True Then
                            .Item("DIASC").Total = .Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then


                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "C" & "')"
                                ' This reads a different table from the DIASO to DIASS counts,
                                ' although the filter uses the same column names.
                                xDiasAusentismoOtros = gdtAUSENTISMOSc.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                ' DIASC.Total is later subtracted from the payable days in both
                                ' c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados.
                                .Item("DIASC").Total = DiasTrabajados
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "D" rows in gdtAUSENTISMOSc into DDESC.Total. It uses the same captured-value
    ''' override, PagoVigencia check and window rules, and it has no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DDESC").Capturado = True Then
                            .Item("DDESC").Total = .Item("DDESC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "D" & "')"
                                ' Each matching row counts as one day. An empty result sets the
                                ' total to 0.
                                xDiasAusentismoOtros = gdtAUSENTISMOSc.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                .Item("DDESC").Total = DiasTrabajados
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type "X" rows in gdtAUSENTISMOSc into DIASX.Total. It follows the same rules as the
    ''' DDESC count.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DIASX").Capturado = True Then
                            .Item("DIASX").Total = .Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim xSql As String
                                Dim xDiasAusentismoOtros() As DataRow
                                Dim ldtInicio As Date
                                Dim ldtFin As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ldtInicio = mPERIODO.FechaCorteInicial
                                    ldtFin = mPERIODO.FechaCorteFinal
                                Else
                                    ldtInicio = mPERIODO.FechaInicial
                                    ldtFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                    ldtInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                xSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='" & "X" & "')"
                                ' Only Total is written, so Cap1 stays as it was unless the
                                ' concept was captured.
                                xDiasAusentismoOtros = gdtAUSENTISMOSc.Select(xSql)
                                DiasTrabajados = xDiasAusentismoOtros.Length
                                .Item("DIASX").Total = DiasTrabajados
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows for the worker into DVAC.Total. Unlike the absence counts, it runs
    ''' whatever PagoVigencia says, and it takes its window type from TipoCorteVacaciones instead of
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasTrabajados As Integer = 0
                        If .Item("DVAC").Capturado = True Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        Else
                            Dim xSql As String
                            Dim xDiasAusentismosVac() As DataRow
                            Dim ldtInicio As Date
                            Dim ldtFin As Date
                            ' This is a separate setting from the absence window, so vacations and
                            ' absences can be counted over different date ranges.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                ldtInicio = mPERIODO.FechaCorteInicial
                                ldtFin = mPERIODO.FechaCorteFinal
                            Else
                                ldtInicio = mPERIODO.FechaInicial
                                ldtFin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= ldtInicio And mTRABAJADOR.FechaUltimoMov <= ldtFin Then
                                ldtInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' gdtVACACIONES uses its own column names for the worker key, the day
                            ' and the absence key. The filter selects only rows keyed "V".
                            xSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                 & "(FECHA>='" & Format(ldtInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(ldtFin, "dd/MM/yyyy") & "') and " _
                                 & "(CLAVE_AUSENTISMO ='" & "V" & "')"
                            xDiasAusentismosVac = gdtVACACIONES.Select(xSql)
                            DiasTrabajados = xDiasAusentismosVac.Length
                            ' DVAC.Total feeds both c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados,
                            ' where it is subtracted from the days worked.
                            .Item("DVAC").Total = DiasTrabajados
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the payable days (DNOM) from the worker's days worked minus vacations and absences.
    ''' The precedence is a captured DNOM first, then a captured DVIG, then the calculation chosen
    ''' by PagoVigencia. The result is never left below zero.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ldtot As Double = 0
        Dim ldtot2 As Double = 0
        Dim xTrab As CLS_TRABAJADORc
        Dim ldcap1 As Double
        Try
            With mTRABAJADOR
                xTrab = mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A captured DNOM also overwrites DVIG.Total, so both concepts report the
                        ' typed amount.
                        If .Item("DNOM").Capturado = True Then
                            .Item("DNOM").Total = .Item("DNOM").Cap1
                            .Item("DVIG").Total = .Item("DNOM").Cap1
                        Else

                            ' If DVIG was captured, DNOM takes DVIG's Total, which
                            ' c_DVIG_DiasTrabajados sets from Cap1. That means DVIG must be
                            ' processed before this method.
                            If .Item("DVIG").Capturado = True Then
                                .Item("DNOM").Total = .Item("DVIG").Total
                            Else
                                ' In this branch ldtot and ldtot2 are still 0, so the result is
                                ' days worked minus DVAC plus SEPD. For example, 15 - 3 + 1 gives
                                ' 13.
                                If gPARAMS02.PagoVigencia = "SI" Then
                                    .Item("DNOM").Total = xTrab.DiasTrabajados - .Item("DVAC").Total
                                    ldcap1 = .Item("DNOM").Total
                                    .Item("DNOM").Total = ldcap1 - (ldtot + ldtot2) + .Item("SEPD").Total

                                Else
                                    ' Starts from days worked plus SEPD and subtracts vacations
                                    ' and paid leave. For example, 15 + 0 - (2 + 1) gives 12. The
                                    ' absence totals are then taken off through DAUS below.
                                    ldcap1 = xTrab.DiasTrabajados + .Item("SEPD").Total
                                    ldtot = .Item("DVAC").Total + .Item("DIASC").Total
                                    ldtot2 = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                                    .Item("DNOM").Total = ldcap1 - ldtot
                                    ' The result is clamped to zero before the absences are
                                    ' subtracted, so the later subtraction starts from a
                                    ' non-negative value.
                                    If .Item("DNOM").Total < 0 Then
                                        .Item("DNOM").Total = 0
                                    End If
                                    ' Copies each absence Total into its Cap1, so Cap1 shows the
                                    ' final figures even for concepts whose count method writes
                                    ' only Total, or that are computed elsewhere (DINCAP, DIASM,
                                    ' DIAST).
                                    .Item("DIASF").Cap1 = .Item("DIASF").Total
                                    .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                                    .Item("DIASM").Cap1 = .Item("DIASM").Total
                                    .Item("DIAST").Cap1 = .Item("DIAST").Total
                                    .Item("DIASO").Cap1 = .Item("DIASO").Total
                                    .Item("DIASP").Cap1 = .Item("DIASP").Total
                                    .Item("DIASR").Cap1 = .Item("DIASR").Total
                                    .Item("DIASS").Cap1 = .Item("DIASS").Total
                                    ' This DAUS is wider than the one in c_DAUS_DiasDeAusentismos:
                                    ' it also includes incapacity (DINCAP), DIASM and DIAST. It
                                    ' overwrites whatever that method stored.
                                    .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                                    .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                                    ' Continuing the example, absences of DIASF 1 and DIASO 1 give
                                    ' DAUS 2, so DNOM becomes 12 - 2 = 10.
                                    .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                                End If
                            End If
                        End If

                        ' This final clamp covers every branch, including a negative captured
                        ' amount or absences that exceed the remaining days. For example, 3 - 5
                        ' becomes 0.
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker key, because xTrab is assigned before any concept is
            ' touched.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & xTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of the perception concepts listed in ConceptosPrevisionSocial into concept
    ''' 49, and then adds 49's total into EX49. Both additions accumulate onto the existing values,
    ''' so the concepts must be reset beforehand for each run.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim lintDiasFalta As Integer
                        Dim ldtMonto As Double
                        Dim ldtIntegradoTotal As Double
                        Dim cPS As CLS_CONCEPTO
                        Dim sPs As String

                        ' Math.Round rounds to even by default. For example, 12.5 days become 12
                        ' and 13.5 days become 14.
                        lintDiasFalta = Math.Round(.Item("DNOM").Total + .Item("DPEND").Total)
                        ' The per-day amount is the daily UMA when concept 49 is flagged "SI", and
                        ' otherwise the minimum wage. IIf evaluates both values before choosing
                        ' one.
                        ldtMonto = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ldtIntegradoTotal = ldtMonto * lintDiasFalta
                        ' Going through Decimal.Truncate drops the fraction toward zero. For
                        ' example, 103.74 × 12 = 1244.88 becomes 1244.
                        ldtIntegradoTotal = System.Convert.ToDouble(Decimal.Truncate(New Decimal(ldtIntegradoTotal)))

                        ' Walks every concept in the collection, including concept 49 itself. Only
                        ' concepts whose type is "P" and whose key appears in the configured list
                        ' are added.
                        For Each cPS In mCONCEPTOS
                            sPs = cPS.Clave.Trim & ","
                            ' The key is searched with a comma on both sides (a comma is put in
                            ' front of the list), so every key in the list, including the last
                            ' one, needs a trailing comma. The nonzero position from InStr
                            ' combines with the Boolean test as a true condition.
                            If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & sPs) And cPS.TipoConcepto.Trim = "P" Then
                                .Item("49").Total += cPS.Total
                            End If
                        Next

                        ' EX49 receives 49's full accumulated total, again with +=. Its previous
                        ' value is kept and added to.
                        .Item("EX49").Total += .Item("49").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Fills DVAC.Total from the worker's stored vacation days, unless DVAC was captured. The extra
    ''' collections passed in are not read by this method.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vlngDiasVacaciones As Integer
        Dim lintDias As Integer = 0

        Try
            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS
                        ' A captured DVAC with Cap1 = 0 leaves Total unchanged, instead of setting
                        ' it to zero.
                        If .Item("DVAC").Capturado = True Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else

                            vlngDiasVacaciones = mTRABAJADOR.DiasVacaciones
                            ' Zero or negative stored vacation days also leave DVAC.Total as it
                            ' was, so a value set earlier by c_DVAC_DiasDeVacaciones survives.
                            If vlngDiasVacaciones > 0 Then
                                .Item("DVAC").Total = vlngDiasVacaciones
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the days in force (DVIG) as days worked minus vacations, paid leave and DPXP. It can
    ''' restore the full days worked for periods whose category starts with "Q", and it never stores
    ''' a negative result.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xTrab As CLS_TRABAJADORc
        Dim xPer As CLS_PERIODO
        Dim xNomina As CLS_COLLECTION_CONCEPTOS
        Dim ldtot As Double = 0
        Dim ldtot2 As Double = 0
        Try
            With mTRABAJADOR
                xTrab = mTRABAJADOR
                With mPERIODO
                    xPer = mPERIODO
                    With mCONCEPTOS
                        xNomina = mCONCEPTOS
                        If .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' ldtot is the amount subtracted. ldtot2 only sums the gdtFALTAS-based
                            ' absences for the "Q" check below. For example, DVAC 2 + DIASC 0 +
                            ' DPXP 1 gives 3.
                            ldtot = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                            ldtot2 = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' Continuing the example, 15 days worked minus 3 gives DVIG 12.
                            .Item("DVIG").Total = xTrab.DiasTrabajados - ldtot
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' When PagoVigencia is "NO", a period category starting with "Q"
                                ' and absences exceeding the days worked reset DVIG to the full
                                ' days worked. For example, absences of 16 against 15 days worked
                                ' give 15.
                                If Mid(xPer.Categoria, 1, 1) = "Q" And ldtot2 > xTrab.DiasTrabajados Then
                                    .Item("DVIG").Total = xTrab.DiasTrabajados
                                End If
                            End If
                            ' The result is clamped, so vacations and leave larger than the days
                            ' worked give 0 instead of a negative number.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is reported with the worker key and then swallowed, so DVIG keeps
            ' whatever value was set before the failure.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
