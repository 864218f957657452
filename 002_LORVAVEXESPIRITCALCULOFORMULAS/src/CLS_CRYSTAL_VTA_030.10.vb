' Computes day-count and benefit concepts for one worker in one payroll period by writing the
' Total field, and sometimes the Cap1 field, of entries in a concept collection looked up by key.
' Most day counters follow the same path. A captured value is copied as is. Otherwise, when
' gPARAMS02.PagoVigencia is "NO", a date window is picked from the period and moved forward to the
' worker's last movement date if that date falls inside it. The number of matching rows in a
' shared global DataTable then becomes the day count. c_DNOM_DiasDeNomina reads those Totals to
' derive payable days, and c_49_PREVISION_SOCIAL_ reads DNOM and DPEND, so the counters must run
' before them for their values to be included. No function here returns a value; each yields
' Nothing, and every error is caught and shown in a message box, leaving any fields already
' written in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONCEPTO.CALCULOS
Imports MINETRA.ESPIRIT.CLASES.CLS_METODOS_ACTIVE_R
Imports MINETRA.ESPIRIT.CLASES
Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO
#Region "CONCEPTO DE CALCULOS"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                ' Inside this block a leading dot refers to the concept collection, the innermost
                ' With, while worker fields are reached through mTRABAJADOR by name.
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    ' A captured entry is taken as given: Cap1 becomes Total, with no window,
                    ' count or cap applied.
                    If .Item("DIAST").Capturado = True Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        ' Counting from the tables happens only for this setting; any other value
                        ' of PagoVigencia leaves the concept exactly as it came in.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any
                            ' other value selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            ' A last movement inside the window narrows it to start on that date,
                            ' so earlier days are not counted. For example, a 01/03–15/03 window
                            ' with FechaUltimoMov 10/03 becomes 10/03–15/03. A movement outside
                            ' the window leaves it unchanged.
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter is built as text for DataTable.Select. The trimmed worker
                            ' key goes between single quotes, both bounds are formatted
                            ' dd/MM/yyyy, and both bounds are inclusive.
                            mWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(FECHA>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'T')"
                            ' The number of matching rows is taken as the day count, so each
                            ' qualifying record adds one day.
                            rows = gdtINCAPACIDADES.Select(mWhere)
                            mTotal = rows.Length
                            ' Periods whose Categoria starts with S cap the count at 6; for
                            ' example, 8 matching rows give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mTotal > 6 Then mTotal = 6
                            ' Periods starting with Q cap the count at 15 only when the worker's
                            ' CategoriaFactor is C and PagoConfianza is on. All four conditions
                            ' must hold; otherwise the raw count stays.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And mTotal > 15 Then mTotal = 15
                            ' Writing Cap1 as well as Total keeps the computed figure in Cap1,
                            ' which c_DAUS_DiasDeAusentismos sums alongside Total.
                            .Item("DIAST").Cap1 = mTotal
                            .Item("DIAST").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message is the only error output. Control returns to the caller, and any Cap1 or
            ' Total written before the failure remains.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASO days the same way as DIAST, but from gdtFALTAS. It filters rows of tipo O on
    ''' the columns cve146 and fha194, and uses TipoCorteAusentismo to choose the window.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DIASO").Capturado = True Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            ' All absence and leave counters share TipoCorteAusentismo, unlike
                            ' DIAST, which has its own setting.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same inclusive filter shape as DIAST, but gdtFALTAS keys the worker
                            ' by cve146 and the date by fha194.
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='O')"
                            rows = gdtFALTAS.Select(mWhere)
                            mTotal = rows.Length
                            ' Here the cap of 6 depends on the worker's trimmed ClaveTipoNomina
                            ' being "1", not on the period category. For example, 7 rows on that
                            ' payroll type become 6, while other types keep 7.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mTotal > 6 Then mTotal = 6
                            .Item("DIASO").Cap1 = mTotal
                            .Item("DIASO").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASP days from gdtFALTAS rows of tipo P. It uses the same window, capture rule and
    ''' cap of 6 on payroll type "1" as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DIASP").Capturado = True Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='P')"
                            ' Counting mirrors DIASO; only the tipo letter P and the concept key
                            ' change.
                            rows = gdtFALTAS.Select(mWhere)
                            mTotal = rows.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mTotal > 6 Then mTotal = 6
                            .Item("DIASP").Cap1 = mTotal
                            .Item("DIASP").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASR days from gdtFALTAS rows of tipo R. Only the tipo letter and the concept key
    ''' differ from DIASO and DIASP.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DIASR").Capturado = True Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='R')"
                            rows = gdtFALTAS.Select(mWhere)
                            mTotal = rows.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mTotal > 6 Then mTotal = 6
                            .Item("DIASR").Cap1 = mTotal
                            .Item("DIASR").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASS days from gdtFALTAS rows of tipo S, following the DIASO pattern step for step,
    ''' including the cap of 6 for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='S')"
                            rows = gdtFALTAS.Select(mWhere)
                            mTotal = rows.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mTotal > 6 Then mTotal = 6
                            .Item("DIASS").Cap1 = mTotal
                            .Item("DIASS").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DAUS by summing the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS,
    ''' separately for Cap1 and for Total. It reads only values already in the collection, so those
    ''' counters must run first; DIASF is read here but not filled here. There is no capture check,
    ''' so DAUS is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim rows As System.Data.DataRow()
                    Dim mWhere As String
                    Dim mTotal As Integer = 0
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mdFechaCorteInicio As Date
                        Dim mdFechaCorteFin As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                            mdFechaCorteFin = mPERIODO.FechaCorteFinal
                        Else
                            mdFechaCorteInicio = mPERIODO.FechaInicial
                            mdFechaCorteFin = mPERIODO.FechaFinal
                        End If
                        If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                            mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Cap1 and Total are summed apart, so each DAUS field reflects the
                        ' matching field of its sources. A source whose Cap1 and Total agree
                        ' contributes the same amount to both sums.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        ' For example, DIASF 1, DIASO 2, DIASP 0, DIASR 1 and DIASS 0 give a DAUS
                        ' Total of 4.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASC days from gdtAUSENTISMOSc rows of tipo C in the window. Unlike the absence
    ''' counters, it writes only Total, leaving Cap1 as it was, and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='C')"
                            ' gdtAUSENTISMOSc is filtered on the same cve146 and fha194 columns as
                            ' gdtFALTAS.
                            rows = gdtAUSENTISMOSc.Select(mWhere)
                            mTotal = rows.Length
                            ' Only Total is set. c_DNOM_DiasDeNomina reads this Total and
                            ' subtracts it together with DVAC on its default path.
                            .Item("DIASC").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DDESC days from gdtAUSENTISMOSc rows of tipo D, in the same shape as DIASC: Total
    ''' only, no cap, and nothing written when PagoVigencia is not "NO".
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='D')"
                            rows = gdtAUSENTISMOSc.Select(mWhere)
                            mTotal = rows.Length
                            .Item("DDESC").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASX days from gdtAUSENTISMOSc rows of tipo X, following the DIASC pattern.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mWhere As String
                            Dim rows As System.Data.DataRow()
                            Dim mdFechaCorteInicio As Date
                            Dim mdFechaCorteFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                                mdFechaCorteFin = mPERIODO.FechaCorteFinal
                            Else
                                mdFechaCorteInicio = mPERIODO.FechaInicial
                                mdFechaCorteFin = mPERIODO.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                                mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='X')"
                            rows = gdtAUSENTISMOSc.Select(mWhere)
                            mTotal = rows.Length
                            .Item("DIASX").Total = mTotal
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DVAC days from gdtVACACIONES rows with CLAVE_AUSENTISMO V. Unlike the other counters,
    ''' it does not check PagoVigencia, so a non-captured DVAC is recounted under every setting. Its
    ''' window comes from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTotal As Integer = 0
                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        Dim mWhere As String
                        Dim rows As System.Data.DataRow()
                        Dim mdFechaCorteInicio As Date
                        Dim mdFechaCorteFin As Date
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mdFechaCorteInicio = mPERIODO.FechaCorteInicial
                            mdFechaCorteFin = mPERIODO.FechaCorteFinal
                        Else
                            mdFechaCorteInicio = mPERIODO.FechaInicial
                            mdFechaCorteFin = mPERIODO.FechaFinal
                        End If
                        If (mTRABAJADOR.FechaUltimoMov >= mdFechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= mdFechaCorteFin) Then
                            mdFechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' gdtVACACIONES is filtered on the same CLAVE_TRABAJADOR and FECHA columns
                        ' as gdtINCAPACIDADES.
                        mWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                            "(FECHA>='" & Format(mdFechaCorteInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(mdFechaCorteFin, "dd/MM/yyyy") & "') and " &
                            "(CLAVE_AUSENTISMO ='V')"
                        rows = gdtVACACIONES.Select(mWhere)
                        mTotal = rows.Length
                        ' c_DIAS_DiasVacaciones also writes DVAC Total, so whichever of the two
                        ' runs later decides the value that c_DNOM_DiasDeNomina reads.
                        .Item("DVAC").Total = mTotal
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payable days into DNOM along one of four paths, chosen in order: a captured DNOM, a
    ''' captured DVIG, PagoVigencia "SI", or the default path that subtracts vacations, paid leave
    ''' and all absences from days worked. It reads the Totals of many concepts, so their counters
    ''' must have run before it. A negative result is raised to 0 on every path that completes.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared before Try so the Catch block can put the worker key in its message.
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = Nothing
        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS_FALTA As Double = 0
        Dim mDIAS_NOMINA As Double = 0
        Dim mDIAS_VACACIONES As Double = 0
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            'Si DNOM se captura directamente
            If mCONCEPTOS_.Item("DNOM").Capturado = True Then
                ' A captured DNOM wins over every other path, and its Cap1 is also copied into
                ' DVIG's Total.
                mCONCEPTOS_.Item("DNOM").Total = mCONCEPTOS_.Item("DNOM").Cap1
                mCONCEPTOS_.Item("DVIG").Total = mCONCEPTOS_.Item("DNOM").Cap1

                'Aunque no se capture directamente pagamos con vigencia de contrato
            ElseIf mCONCEPTOS_.Item("DVIG").Capturado = True Then
                ' A captured DVIG is copied into DNOM by its Total, not its Cap1.
                mCONCEPTOS_.Item("DNOM").Total = mCONCEPTOS_.Item("DVIG").Total


            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' The starting figure is DiasTrabajados minus vacation days; for example, 15
                ' worked and 3 DVAC give 12.
                mCONCEPTOS_.Item("DNOM").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total
                mDIAS_VACACIONES = mCONCEPTOS_.Item("DNOM").Total
                ' At this point mDIAS_NOMINA and mDIAS_FALTA are still 0, so the result is the
                ' previous figure plus SEPD. Continuing the example, SEPD 1 gives 13. Absences are
                ' not subtracted on this path.
                mCONCEPTOS_.Item("DNOM").Total = mDIAS_VACACIONES - (mDIAS_NOMINA + mDIAS_FALTA) + mCONCEPTOS_.Item("SEPD").Total

                'Dias pagados sin vigencia.
            Else
                ' Default path: days worked plus SEPD form the base; for example, 15 worked and
                ' SEPD 0 give 15.
                mDIAS_VACACIONES = mTRABAJADOR_.DiasTrabajados + mCONCEPTOS_.Item("SEPD").Total
                ' Vacation and paid-leave days come off the base. With DVAC 3 and DIASC 1 this is
                ' 4, leaving DNOM at 11.
                mDIAS_NOMINA = mCONCEPTOS_.Item("DVAC").Total +
                               mCONCEPTOS_.Item("DIASC").Total

                ' Sum of the eight absence concepts; the same sum is rebuilt below as the DAUS
                ' Total.
                mDIAS_FALTA = mCONCEPTOS_.Item("DIASF").Total +
                              mCONCEPTOS_.Item("DINCAP").Total +
                              mCONCEPTOS_.Item("DIASM").Total +
                              mCONCEPTOS_.Item("DIAST").Total +
                              mCONCEPTOS_.Item("DIASO").Total +
                              mCONCEPTOS_.Item("DIASP").Total +
                              mCONCEPTOS_.Item("DIASR").Total +
                              mCONCEPTOS_.Item("DIASS").Total

                mCONCEPTOS_.Item("DNOM").Total = mDIAS_VACACIONES - mDIAS_NOMINA
                ' Clamped before absences are removed, so a base smaller than vacations plus leave
                ' starts the next step from 0.
                If mCONCEPTOS_.Item("DNOM").Total < 0 Then mCONCEPTOS_.Item("DNOM").Total = 0


                ' Copies each absence Total into its Cap1, aligning the two fields before both are
                ' summed into DAUS.
                mCONCEPTOS_.Item("DIASF").Cap1 = mCONCEPTOS_.Item("DIASF").Total
                mCONCEPTOS_.Item("DINCAP").Cap1 = mCONCEPTOS_.Item("DINCAP").Total
                mCONCEPTOS_.Item("DIASM").Cap1 = mCONCEPTOS_.Item("DIASM").Total
                mCONCEPTOS_.Item("DIAST").Cap1 = mCONCEPTOS_.Item("DIAST").Total
                mCONCEPTOS_.Item("DIASO").Cap1 = mCONCEPTOS_.Item("DIASO").Total
                mCONCEPTOS_.Item("DIASP").Cap1 = mCONCEPTOS_.Item("DIASP").Total
                mCONCEPTOS_.Item("DIASR").Cap1 = mCONCEPTOS_.Item("DIASR").Total
                mCONCEPTOS_.Item("DIASS").Cap1 = mCONCEPTOS_.Item("DIASS").Total

                ' Unlike c_DAUS_DiasDeAusentismos, this DAUS also includes DINCAP, DIASM and
                ' DIAST, giving eight concepts instead of five. It replaces any DAUS values
                ' written earlier.
                mCONCEPTOS_.Item("DAUS").Cap1 = mCONCEPTOS_.Item("DINCAP").Cap1 +
                                                mCONCEPTOS_.Item("DIASM").Cap1 +
                                                mCONCEPTOS_.Item("DIAST").Cap1 +
                                                mCONCEPTOS_.Item("DIASF").Cap1 +
                                                mCONCEPTOS_.Item("DIASO").Cap1 +
                                                mCONCEPTOS_.Item("DIASP").Cap1 +
                                                mCONCEPTOS_.Item("DIASR").Cap1 +
                                                mCONCEPTOS_.Item("DIASS").Cap1


                mCONCEPTOS_.Item("DAUS").Total = mCONCEPTOS_.Item("DINCAP").Total +
                                                 mCONCEPTOS_.Item("DIASM").Total +
                                                 mCONCEPTOS_.Item("DIAST").Total +
                                                 mCONCEPTOS_.Item("DIASF").Total +
                                                 mCONCEPTOS_.Item("DIASO").Total +
                                                 mCONCEPTOS_.Item("DIASP").Total +
                                                 mCONCEPTOS_.Item("DIASR").Total +
                                                 mCONCEPTOS_.Item("DIASS").Total

                mCONCEPTOS_.Item("DAUS").Total = mCONCEPTOS_.Item("DIASF").Total +
                                                 mCONCEPTOS_.Item("DINCAP").Total +
                                                 mCONCEPTOS_.Item("DIASM").Total +
                                                 mCONCEPTOS_.Item("DIAST").Total +
                                                 mCONCEPTOS_.Item("DIASO").Total +
                                                 mCONCEPTOS_.Item("DIASP").Total +
                                                 mCONCEPTOS_.Item("DIASR").Total +
                                                 mCONCEPTOS_.Item("DIASS").Total

                ' Absences are subtracted last; continuing the example, DNOM 11 with 2 absence
                ' days gives 9.
                mCONCEPTOS_.Item("DNOM").Total = mCONCEPTOS_.Item("DNOM").Total - mCONCEPTOS_.Item("DAUS").Total
            End If
            ' Final clamp shared by all four paths, so DNOM never ends negative; for example, 11
            ' with 14 absence days ends at 0.
            If mCONCEPTOS_.Item("DNOM").Total < 0 Then mCONCEPTOS_.Item("DNOM").Total = 0

        Catch ex As Exception
            ' The message includes the trimmed worker key so the failing record can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + mTRABAJADOR_.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of every P-type concept listed in ConceptosPrevisionSocial into 49, then
    ''' copies the result to EX49, capped at the daily-wage limit, as the exempt part.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mAnterior, MONTO_MENSUAL As Double
        Dim sAux As String
        Dim Sd As Double
        Dim dias As Integer
        Dim mConcepto As CLS_CONCEPTO
        Dim xConcepto As String

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS


            ' DNOM plus DPEND is converted with CType, which rounds to the nearest integer with
            ' ties going to the even number. For example, 14.5 becomes 14 and 15.5 becomes 16.
            dias = CType(mCONCEPTOS_.Item("DNOM").Total + mCONCEPTOS_.Item("DPEND").Total, Integer)

            '/*Salario diario para el calculo grabado desde logos
            Sd = IIf(mCONCEPTOS_.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '    /* Se calcula el monto para la cuota seguro */
            MONTO_MENSUAL = Sd * dias
            ' The cap is Sd times the day count with the fraction dropped; for example, Sd 100.5
            ' and 15 days give 1507.5, kept as 1507. Sd is UMA_Diario when concept 49 has
            ' AplicaUma "SI", and SalarioMinimoDf otherwise.
            MONTO_MENSUAL = Math.Truncate(CDec(MONTO_MENSUAL))

            For Each mConcepto In mCONCEPTOS
                ' The list, its spaces removed, and the key are both wrapped in commas, so only a
                ' whole entry of ConceptosPrevisionSocial matches, the last one included. Both key
                ' and type are trimmed before comparing.
                xConcepto = "," + mConcepto.Clave.Trim + ","
                If ((InStr("," + Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") + ",", xConcepto) > 0) And (mConcepto.TipoConcepto.Trim = "P")) Then
                    ' Adds onto whatever Total concept 49 already holds rather than starting from
                    ' zero.
                    mCONCEPTOS_.Item("49").Total += mConcepto.Total
                End If
            Next

            mCONCEPTOS_.Item("EX49").Total = mCONCEPTOS_.Item("49").Total
            ' Any amount above the cap stays only in 49; for example, 49 at 2000 against a cap of
            ' 1507 gives EX49 1507.
            If mCONCEPTOS_.Item("EX49").Total > MONTO_MENSUAL Then mCONCEPTOS_.Item("EX49").Total = MONTO_MENSUAL

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DVAC Total from either its captured value or the worker's DiasVacaciones, without
    ''' reading any absence table.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDiasVacaciones As Integer
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mDIASPAGADO As Integer = 0
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS


            ' When DVAC is not captured, the worker's DiasVacaciones is used only if it is above
            ' 0. A value of 0 or less keeps the Total as it was.
            If mCONCEPTOS_.Item("DVAC").Capturado = True Then
                ' A captured DVAC whose Cap1 is 0 leaves the Total unchanged rather than setting
                ' it to 0.
                If mCONCEPTOS_.Item("DVAC").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("DVAC").Total = mCONCEPTOS_.Item("DVAC").Cap1
                End If


            Else
                'Leemos los dias de vacaciones de la plantilla
                'y los asignamos al concepto correspondiente.
                mDiasVacaciones = mTRABAJADOR_.DiasVacaciones
                'Asignamos los dias de vacaciones al concepto
                If mDiasVacaciones > 0 Then mCONCEPTOS_.Item("DVAC").Total = mDiasVacaciones

            End If


        Catch ex As Exception

            ' Same handling as the other calculators: the message is shown and any value already
            ' written stays.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)

        End Try
    End Function

#End Region

End Class
