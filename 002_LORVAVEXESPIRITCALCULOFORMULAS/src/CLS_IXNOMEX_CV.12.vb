' Computes day counts for payroll concepts for one worker and one period, writing each result into
' the Total, and for several concepts also the Cap1, of a concept keyed by a short code in the
' concept collection. Each absence method either copies a captured Cap1 or, when PagoVigencia is
' "NO", counts the worker's rows in a global DataTable between dates taken from the period and
' moved forward to the worker's last movement date when that date falls inside them.
' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina then add those per-concept totals, so the
' individual day methods must run before them. c_49_PREVISION_SOCIAL_ reads the DNOM result and
' sums other concepts' totals. Each method catches its own exceptions, shows them in a message box
' and leaves whatever it had already written in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PESOS
Imports LORVAVEX.ESPIRIT.MOD_ERRORES
Imports LORVAVEX.ESPIRIT.MOD_UTILERIAS


Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIAST, the count of incapacity days from work-related resolutions. It uses the
    ''' incapacity cut-off setting and the gdtINCAPACIDADES table, where each matching row counts as
    ''' one day. Like every method here it is a Function with no Return, so it yields Nothing and
    ''' reports its result only through the concept collection.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception, including a missing "DIAST" key in the collection, ends up in the message
        ' box below instead of stopping the payroll run.
        Try
            ' Inside the inner With, ".Item" refers to the concept collection, so the worker is
            ' always written out by name as mTRABAJADOR.
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Stays 0 when no rows match, so a worker with no incapacities gets 0 in both
                    ' Cap1 and Total.
                    Dim mDIAS As Integer = 0

                    ' A captured concept keeps the value entered by hand. Cap1 is copied to Total
                    ' and no table is read.
                    If .Item("DIAST").Capturado = True Then
                        '//////////////////////////////////////////////////////////////////////
                        '/// DIAS DE INCAPACIDAD (Resoluciones de Trabajos)
                        '//////////////////////////////////////////////////////////////////////
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        ' When PagoVigencia is anything other than "NO", nothing is written, so
                        ' DIAST keeps whatever Total it already held.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' "A" selects the period's cut-off dates. Any other value, including
                            ' an empty one, selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' A last movement inside the window moves the start forward. For a
                            ' 01/03 to 15/03 window with a last movement on 10/03, only rows dated
                            ' 10/03 to 15/03 are counted. A movement outside the window leaves
                            ' both dates unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Single quotes in the worker key are doubled so that the key stays
                            ' one literal inside the DataTable filter expression. The dates are
                            ' written as dd/MM/yyyy text within quotes, and the range includes
                            ' both ends.
                            mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='I') and " & _
                                      "(clasificacion = 'T')"
                            ' Each returned row is counted as one day, so two rows for the same
                            ' date would count as two days.
                            mAUSENTISMOS = gdtINCAPACIDADES.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length

                            ' On periods whose category starts with "S", the count is capped at 6.
                            ' Nine matching rows, for example, give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If
                            ' On periods whose category starts with "Q", the cap is 15, and it
                            ' applies only to workers with CategoriaFactor "C" when PagoConfianza
                            ' is set. Because VB's And evaluates every operand, all three
                            ' conditions are always evaluated.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If mDIAS > 15 Then
                                    mDIAS = 15
                                End If
                            End If

                            ' Cap1 and Total are both set to the capped count, so
                            ' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina see the same value
                            ' whichever field they read.
                            .Item("DIAST").Cap1 = mDIAS
                            .Item("DIAST").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' The message names the method so the failing concept can be identified. Values
            ' written before the failure stay in the collection.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DIASO from rows of tipo "O" in gdtFALTAS, matched on the worker key column cve146 and
    ''' the date column fha194. It follows the same capture, PagoVigencia and date-window steps as
    ''' DIAST, but it takes its window from TipoCorteAusentismo and applies a different cap.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' Captured values are passed to Total unchanged and bypass the cap below.
                    If .Item("DIASO").Capturado = True Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' Uses the absence cut-off setting, which is shared with DIASP, DIASR,
                            ' DIASS, DIASC, DDESC and DIASX, and not the incapacity setting used
                            ' by DIAST.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Rows dated before a last movement that falls inside the window are
                            ' excluded. A movement on the window's first day changes nothing.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter selects rows of tipo "O". The other gdtFALTAS methods
                            ' build the same filter with their own tipo letter.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='O')"
                            mAUSENTISMOS = gdtFALTAS.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length

                            ' The cap depends on the worker's payroll type and not on the period
                            ' category. A worker whose trimmed ClaveTipoNomina is "1" is limited
                            ' to 6, so 8 rows give 6, while any other type keeps the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' Both fields receive the capped count, which keeps Cap1 consistent
                            ' with the value c_DAUS_DiasDeAusentismos adds.
                            .Item("DIASO").Cap1 = mDIAS
                            .Item("DIASO").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DIASP from rows of tipo "P" in gdtFALTAS. Capture, PagoVigencia, window and the 6-day
    ''' cap for payroll type "1" work exactly as in DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' A captured DIASP ignores the table even if it holds rows for the period.
                    If .Item("DIASP").Capturado = True Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1

                    Else
                        ' With PagoVigencia set to any value other than "NO", DIASP is left as it
                        ' was.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' "A" selects cut-off dates and any other value selects the period
                            ' dates, as in the other absence methods.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Moves the start to the last movement date only when that date lies
                            ' within the chosen window.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Filters on tipo "P" in the same two-column key and date layout that
                            ' the other gdtFALTAS methods use.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='P')"
                            ' The number of returned rows becomes the day count directly, with no
                            ' weighting per row.
                            mAUSENTISMOS = gdtFALTAS.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length

                            ' For example, a type "1" worker with 7 rows gets 6, and a worker of
                            ' any other type with 7 rows gets 7.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos sum Cap1
                            ' values that match the totals.
                            .Item("DIASP").Cap1 = mDIAS
                            .Item("DIASP").Total = mDIAS
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            ' Reports the error and returns, leaving DIASP at whatever value it had been given
            ' before the failure.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DIASR from rows of tipo "R" in gdtFALTAS, using the same steps and 6-day cap as DIASO
    ''' and DIASP.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' Captured DIASR values are taken from Cap1 as entered, with no cap.
                    If .Item("DIASR").Capturado = True Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' Shares the TipoCorteAusentismo choice with the other absence
                            ' concepts, so changing that setting shifts every one of their windows
                            ' together.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Because the comparison includes both ends, a last movement on the
                            ' window's final day narrows the count to that single day.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only rows whose tipo is exactly "R" are counted.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='R')"
                            mAUSENTISMOS = gdtFALTAS.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length

                            ' The cap is checked after counting, so the stored value is at most 6
                            ' for type "1" workers.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' Both fields are kept equal for c_DAUS_DiasDeAusentismos.
                            .Item("DIASR").Cap1 = mDIAS
                            .Item("DIASR").Total = mDIAS
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DIASS from rows of tipo "S" in gdtFALTAS, with the same capture, window and 6-day cap
    ''' rules as the other gdtFALTAS concepts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' A captured DIASS copies Cap1 into Total.
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' "A" selects the cut-off dates and any other value selects the period
                            ' dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Narrows the start to the last movement when it falls within the
                            ' window.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts rows of tipo "S" for this worker in the date range.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='S')"
                            mAUSENTISMOS = gdtFALTAS.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length

                            ' Applies the 6-day cap for payroll type "1".
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' Cap1 and Total both hold the capped count.
                            .Item("DIASS").Cap1 = mDIAS
                            .Item("DIASS").Total = mDIAS
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DAUS, the combined absence days, as the sum of DIASF, DIASO, DIASP, DIASR and DIASS. It
    ''' reads their current values, so those concepts must already be computed. It runs only when
    ''' PagoVigencia is "NO". It has no Capturado check, so a captured DAUS is overwritten here.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' For any other PagoVigencia value, DAUS is left unchanged.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFiltro As String
                        Dim mAUSENTISMOS() As DataRow
                        Dim mFechaInicial As DateTime
                        Dim mFechaFinal As DateTime

                        ' The window computed here is not used by the sums below, which only read
                        ' values already stored in the collection.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The Cap1 sum covers five concepts and leaves out DIAST, DINCAP and
                        ' DIASM. For example, DIASO 1, DIASP 2 and zero for the rest give
                        ' DAUS.Cap1 = 3.
                        .Item("DAUS").Cap1 = (.Item("DIASF").Cap1) + _
                                             (.Item("DIASO").Cap1) + _
                                             (.Item("DIASP").Cap1) + _
                                             (.Item("DIASR").Cap1) + _
                                             (.Item("DIASS").Cap1)

                        ' Total is summed separately from Cap1. For the gdtFALTAS concepts the two
                        ' fields are equal after computation, so the sums agree. A captured
                        ' concept whose Cap1 was not synced, such as DIASF, could make them
                        ' differ.
                        .Item("DAUS").Total = (.Item("DIASF").Total) + _
                                              (.Item("DIASO").Total) + _
                                              (.Item("DIASP").Total) + _
                                              (.Item("DIASR").Total) + _
                                              (.Item("DIASS").Total)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASC from rows of tipo "C" in gdtAUSENTISMOSc. Unlike the gdtFALTAS concepts, it
    ''' applies no cap and writes only Total, leaving Cap1 as it was. c_DNOM_DiasDeNomina treats
    ''' DIASC together with vacation days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' A captured DIASC copies Cap1 into Total.
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' Uses the absence cut-off setting to choose between cut-off dates and
                            ' period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Narrows the start to the last movement date when it lies inside the
                            ' window.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Matches on the same cve146 and fha194 columns as gdtFALTAS, but in
                            ' the gdtAUSENTISMOSc table.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='C')"
                            ' The row count is stored without any cap, whatever the period
                            ' category or payroll type.
                            mAUSENTISMOS = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length
                            ' Only Total is written, so Cap1 keeps whatever value it already had.
                            .Item("DIASC").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' Reports the failure under this method's name.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DDESC from rows of tipo "D" in gdtAUSENTISMOSc, following the same steps as DIASC. None
    ''' of the sums in this class read DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' Captured values are passed from Cap1 to Total.
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' "A" selects the cut-off dates and any other value selects the period
                            ' dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' A last movement inside the window moves the start forward.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts rows of tipo "D" for the worker within the window.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='D')"
                            ' Each row counts as one day, with no upper limit.
                            mAUSENTISMOS = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length
                            ' Writes Total only.
                            .Item("DDESC").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' Reports the error under this method's name.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DIASX from rows of tipo "X" in gdtAUSENTISMOSc, with the same steps as DIASC and DDESC.
    ''' None of the sums in this class read DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' A captured DIASX copies Cap1 into Total.
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            ' Uses the absence cut-off setting.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Narrows the start to the last movement when it falls within the
                            ' window.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts rows of tipo "X" in the same column layout as DIASC and
                            ' DDESC.
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='X')"
                            ' The row count is stored with no cap.
                            mAUSENTISMOS = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length
                            ' Writes Total only.
                            .Item("DIASX").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' Reports the error under this method's name.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC, the vacation days, by counting gdtVACACIONES rows with CLAVE_AUSENTISMO "V" for
    ''' the worker. Unlike the absence methods, it runs whatever the value of PagoVigencia.
    ''' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two runs last decides the
    ''' value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    ' A captured DVAC copies Cap1 into Total, even when Cap1 is 0.
                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        '//////////////////////////////////////////////////////////////////////
                        '/// DIAS DE VACACIONES
                        '//////////////////////////////////////////////////////////////////////
                        Dim mFiltro As String
                        ' Holds the matching vacation rows. Their count becomes the day total.
                        Dim mVACACIONES() As DataRow
                        Dim mFechaInicial As DateTime
                        Dim mFechaFinal As DateTime

                        ' The window comes from TipoCorteVacaciones: "A" selects the cut-off dates
                        ' and any other value selects the period dates.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        ' As with absences, vacation rows before a last movement that falls inside
                        ' the window are not counted.
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' This table uses CLAVE_TRABAJADOR and FECHA, the same columns as
                        ' gdtINCAPACIDADES, with the worker key quote-escaped.
                        mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                  "(FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                  "FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(CLAVE_AUSENTISMO ='V')"
                        ' The number of returned rows becomes the day count.
                        mVACACIONES = gdtVACACIONES.Select(mFiltro)
                        mDIAS = mVACACIONES.Length

                        ' Only Total is written. If no rows match, Total becomes 0 and any earlier
                        ' value is replaced.
                        .Item("DVAC").Total = mDIAS
                    End If
                End With
            End With

        Catch ex As Exception
            ' Reports the error under this method's name.
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DNOM, the payroll days, from the worker's DiasTrabajados and the concept totals already
    ''' computed. It must run after DVAC, DIASC, SEPD and the absence concepts. A captured DNOM or
    ''' DVIG takes priority over any calculation, and the result is never left below 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' These locals are plain aliases of the parameters and refer to the same objects, so every
        ' change lands in the caller's collection.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        ' mTOT_VAC and mTOT_FAL start at 0 and are only assigned in the non-"SI" branch.
        Dim mTOT_VAC As Double = 0
        Dim mTOT_FAL As Double = 0
        Dim mTOT_NET As Double = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also sets DVIG.Total, so both concepts hold the captured number of
            ' days.
            If oCONCEPTOS.Item("DNOM").Capturado = True Then
                oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DNOM").Cap1
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DNOM").Cap1
            Else
                ' A captured DVIG is taken as the payroll days as it stands, with no subtraction
                ' of vacations or absences.
                If oCONCEPTOS.Item("DVIG").Capturado = True Then
                    oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DVIG").Total
                Else
                    ' In the "SI" branch the absence methods have written nothing, and mTOT_FAL
                    ' and mTOT_VAC are still 0. The result is therefore DiasTrabajados minus DVAC
                    ' plus SEPD. For example, 15 worked days, 3 vacation days and 1 SEPD give 13.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        oCONCEPTOS.Item("DNOM").Total = oTRABAJADOR.DiasTrabajados - _
                                                        oCONCEPTOS.Item("DVAC").Total

                        ' Saves the partial result so the next line can add SEPD to it.
                        mTOT_NET = oCONCEPTOS.Item("DNOM").Total
                        oCONCEPTOS.Item("DNOM").Total = mTOT_NET - (mTOT_FAL + mTOT_VAC) + oCONCEPTOS.Item("SEPD").Total
                    Else
                        ' Any PagoVigencia other than "SI" uses this branch. Days start from
                        ' DiasTrabajados plus SEPD. For example, 15 + 0 = 15.
                        mTOT_NET = oTRABAJADOR.DiasTrabajados + _
                                   oCONCEPTOS.Item("SEPD").Total
                        ' DIASC days are grouped with vacation days and subtracted together with
                        ' them. For example, DVAC 2 and DIASC 1 give 3.
                        mTOT_VAC = oCONCEPTOS.Item("DVAC").Total + _
                                   oCONCEPTOS.Item("DIASC").Total

                        ' Adds the same eight absence totals that later make up DAUS.
                        mTOT_FAL = (oCONCEPTOS.Item("DIASF").Total) + _
                                    oCONCEPTOS.Item("DINCAP").Total + _
                                    oCONCEPTOS.Item("DIASM").Total + _
                                    oCONCEPTOS.Item("DIAST").Total + _
                                    oCONCEPTOS.Item("DIASO").Total + _
                                    oCONCEPTOS.Item("DIASP").Total + _
                                    oCONCEPTOS.Item("DIASR").Total + _
                                    oCONCEPTOS.Item("DIASS").Total

                        ' For example, 15 - 3 = 12.
                        oCONCEPTOS.Item("DNOM").Total = mTOT_NET - mTOT_VAC

                        ' Clamps the intermediate value to 0 before the absences are subtracted.
                        If oCONCEPTOS.Item("DNOM").Total < 0 Then
                            oCONCEPTOS.Item("DNOM").Total = 0
                        End If

                        ' Copies each absence Total into its Cap1, so Cap1 matches Total even for
                        ' concepts that only wrote Total. The DAUS Cap1 sum below then agrees with
                        ' the Total sum.
                        oCONCEPTOS.Item("DIASF").Cap1 = oCONCEPTOS.Item("DIASF").Total
                        oCONCEPTOS.Item("DINCAP").Cap1 = oCONCEPTOS.Item("DINCAP").Total
                        oCONCEPTOS.Item("DIASM").Cap1 = oCONCEPTOS.Item("DIASM").Total
                        oCONCEPTOS.Item("DIAST").Cap1 = oCONCEPTOS.Item("DIAST").Total
                        oCONCEPTOS.Item("DIASO").Cap1 = oCONCEPTOS.Item("DIASO").Total
                        oCONCEPTOS.Item("DIASP").Cap1 = oCONCEPTOS.Item("DIASP").Total
                        oCONCEPTOS.Item("DIASR").Cap1 = oCONCEPTOS.Item("DIASR").Total
                        oCONCEPTOS.Item("DIASS").Cap1 = oCONCEPTOS.Item("DIASS").Total

                        ' DAUS here covers eight concepts, including DINCAP, DIASM and DIAST. It
                        ' replaces the five-concept value that c_DAUS_DiasDeAusentismos may have
                        ' stored.
                        oCONCEPTOS.Item("DAUS").Cap1 = oCONCEPTOS.Item("DINCAP").Cap1 + _
                                                        oCONCEPTOS.Item("DIASM").Cap1 + _
                                                        oCONCEPTOS.Item("DIAST").Cap1 + _
                                                        oCONCEPTOS.Item("DIASF").Cap1 + _
                                                        oCONCEPTOS.Item("DIASO").Cap1 + _
                                                        oCONCEPTOS.Item("DIASP").Cap1 + _
                                                        oCONCEPTOS.Item("DIASR").Cap1 + _
                                                        oCONCEPTOS.Item("DIASS").Cap1

                        ' For example, DIASF 1 and DIAST 2 give a DAUS total of 3.
                        oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DINCAP").Total + _
                                                       oCONCEPTOS.Item("DIASM").Total + _
                                                       oCONCEPTOS.Item("DIAST").Total + _
                                                        oCONCEPTOS.Item("DIASF").Total + _
                                                        oCONCEPTOS.Item("DIASO").Total + _
                                                        oCONCEPTOS.Item("DIASP").Total + _
                                                        oCONCEPTOS.Item("DIASR").Total + _
                                                        oCONCEPTOS.Item("DIASS").Total

                        oCONCEPTOS.Item("DAUS").Total = (oCONCEPTOS.Item("DIASF").Total) + _
                                                        oCONCEPTOS.Item("DINCAP").Total + _
                                                        oCONCEPTOS.Item("DIASM").Total + _
                                                        oCONCEPTOS.Item("DIAST").Total + _
                                                        oCONCEPTOS.Item("DIASO").Total + _
                                                        oCONCEPTOS.Item("DIASP").Total + _
                                                        oCONCEPTOS.Item("DIASR").Total + _
                                                        oCONCEPTOS.Item("DIASS").Total

                        ' Continuing the example, 12 - 3 = 9 payroll days. If the absences were
                        ' 14, the result would be -2, which the final check raises to 0.
                        oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DNOM").Total - _
                                                        oCONCEPTOS.Item("DAUS").Total
                    End If
                End If
            End If
            ' This clamp applies to every branch, including captured DNOM and DVIG values. A
            ' captured -1, for example, is stored as 0.
            If oCONCEPTOS.Item("DNOM").Total < 0 Then
                oCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The message includes the trimmed worker key, so the failing employee can be
            ' identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the social-welfare total in concept 49. It adds the Total of every perception
    ''' (TipoConcepto "P") listed in ConceptosPrevisionSocial and copies the result, limited to the
    ''' UMA amount for the paid days, to EX49. The listed concepts must already be computed.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Aliases of the parameters. Totals added through oCONCEPTOS land in the caller's
        ' collection.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim mSALARIO As Double
        Dim mOPERACION As String
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mDIAS, mREALES As Int32

        Dim mUNIDAD_MEDIDA_ACTUALIZACION As Double
        Dim mTOTAL_UMA As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' Paid days are the DNOM and DPEND totals. Assigning their sum to an Int32 rounds any
            ' fractional part to the nearest integer, with halves going to the even number, so
            ' 14.5 becomes 14.
            mDIAS = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total
            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI" and SalarioMinimoDf
            ' for any other value. IIf evaluates both arguments before choosing.
            mUNIDAD_MEDIDA_ACTUALIZACION = IIf(oCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' For example, a daily rate of 100.25 over 15 days gives 1503.75.
            mTOTAL_UMA = mUNIDAD_MEDIDA_ACTUALIZACION * mDIAS

            ' Drops the fraction, so 1503.75 becomes a limit of 1503. The value passes through
            ' Decimal and is stored back as a Double.
            mTOTAL_UMA = Decimal.Truncate(mTOTAL_UMA)

            ' Walks the same collection as oCONCEPTOS. Concept 49's Total is not reset first, so
            ' it adds onto whatever value 49 already holds, and a second call adds the listed
            ' totals again.
            For Each mCONCEPTO In mCONCEPTOS
                ' The key is searched as a whole entry of ConceptosPrevisionSocial, whether or not
                ' the list ends with a comma.
                mOPERACION = "," & mCONCEPTO.Clave.Trim & ","
                ' Removing spaces lets a list written as "A, B" still match "B". Only concepts
                ' whose trimmed TipoConcepto is "P" are added, so a listed deduction is skipped.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mOPERACION) > 0 And _
                        mCONCEPTO.TipoConcepto.Trim = "P" Then
                    With oCONCEPTOS.Item("49")
                        .Total = .Total + mCONCEPTO.Total
                    End With
                End If
            Next

            ' EX49 receives the accumulated total of 49, limited to the UMA amount for the days.
            oCONCEPTOS.Item("EX49").Total = IIf(oCONCEPTOS.Item("49").Total > mTOTAL_UMA, mTOTAL_UMA, oCONCEPTOS.Item("49").Total)

        Catch ex As Exception
            ' Reports the error. Any amounts already added to 49 remain in its Total.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones. A zero captured
    ''' value or a non-positive DiasVacaciones leaves DVAC.Total unchanged. This method and
    ''' c_DVAC_DiasDeVacaciones both write DVAC.Total, so call order decides which value
    ''' c_DNOM_DiasDeNomina subtracts.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Receives the worker's DiasVacaciones when DVAC is not captured.
        Dim mDIAS As Integer
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        ' Keeps its initial value of 0, since nothing in this method assigns it again.
        Dim mTOTAL As Integer = 0

        ' Only the concepts collection is read or written. The annual, balance and overtime
        ' collections passed in are not read here.
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' When DVAC is captured, a Cap1 of 0 is not copied, so a Total written earlier, such
            ' as a row count from c_DVAC_DiasDeVacaciones, is kept.
            If oCONCEPTOS.Item("DVAC").Capturado = True Then
                If oCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    oCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                ' Without a capture, the vacation days come from the worker object rather than
                ' from a table.
                mDIAS = oTRABAJADOR.DiasVacaciones
                ' Only a positive count is written. With 0 or a negative value, DVAC.Total keeps
                ' its previous value.
                If mDIAS > 0 Then
                    oCONCEPTOS.Item("DVAC").Total = mDIAS
                End If
            End If
        Catch ex As Exception
            ' The message names the vacation-days calculation so the error can be traced to it.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
