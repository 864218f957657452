' Computes day-count payroll concepts for one worker and one period by counting matching rows in
' shared, preloaded tables (gdtINCAPACIDADES, gdtFALTAS, gdtAUSENTISMOSc, gdtVACACIONES). Each
' count goes into the Cap1 and/or Total of the concept that mCONCEPTOS holds under its code. Most
' methods follow one path: a captured concept keeps its Cap1 as Total and skips the lookup.
' Otherwise, when gPARAMS02.PagoVigencia is "NO", a date window is chosen from the period, its
' start is moved to the worker's FechaUltimoMov when that date falls inside it, and rows for the
' worker's trimmed Clave inside the window are counted. c_DAUS_DiasDeAusentismos only adds up five
' other concepts, so those must be computed before it in the same run, and no method rethrows an
' error.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    'DISPARADOS POR L O G I C A

    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception, such as a concept code missing from mCONCEPTOS or a column missing from
        ' the filtered table, ends in the Catch below as a message box; the caller gets no error
        ' back and fields already written stay written.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured value wins: Total takes Cap1 as entered and Exit Try leaves
                        ' the method before any table lookup, so a computed count never overwrites
                        ' a captured DIASM.
                        If mCONCEPTOS("DIASM").Capturado Then
                            mCONCEPTOS("DIASM").Total = mCONCEPTOS("DIASM").Cap1
                            Exit Try
                        End If
                        ' The count runs only when PagoVigencia is exactly "NO"; with any other
                        ' value DIASM is not touched here and keeps whatever Cap1 and Total it
                        ' already had.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            ' TipoCorteIncapacidades "A" selects the period's cut window,
                            ' FechaCorteInicial to FechaCorteFinal; any other value uses the
                            ' period's own FechaInicial to FechaFinal.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            ' When the worker's last movement date lies inside the window, both
                            ' ends inclusive, it becomes the window start, so earlier days are not
                            ' counted. Example: window 01/03 to 15/03 with FechaUltimoMov 10/03
                            ' gives 10/03 to 15/03; FechaUltimoMov 20/02 leaves the start at
                            ' 01/03.
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Both bounds are inclusive and are written into the filter as
                            ' dd/MM/yyyy text. Clave is trimmed so that a padded key still matches
                            ' the CLAVE_TRABAJADOR column. Only rows of tipo 'I' with
                            ' clasificacion 'M' qualify.
                            filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fchInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            d = gdtINCAPACIDADES.Select(filtro)
                            ' Each matching row adds one day, so the result is a row count: three
                            ' rows in the window give 3, and two rows on the same date count as 2.
                            ' No rows give 0, and that 0 is still written below.
                            i = d.Length
                            ' Cap1 and Total both get the count, so a later reader of either
                            ' field, such as the DAUS sum, sees the same number.
                            mCONCEPTOS("DIASM").Cap1 = i
                            mCONCEPTOS("DIASM").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The prefix names the failing method so the user can tell which concept went wrong;
            ' execution then returns to the caller normally.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DIASM_DiasIncapacidadMaternidad over gdtINCAPACIDADES with the
    ''' TipoCorteIncapacidades window; only the concept code DIAST and the clasificacion letter
    ''' differ.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIAST keeps its entered Cap1 as Total and the lookup is
                        ' skipped.
                        If mCONCEPTOS("DIAST").Capturado Then
                            mCONCEPTOS("DIAST").Total = mCONCEPTOS("DIAST").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            ' Same inclusive clipping of the window start to FechaUltimoMov as for
                            ' DIASM.
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts rows of tipo 'I' with clasificacion 'T'. Since DIASM requires
                            ' 'M', the two concepts never count the same row.
                            filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fchInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            d = gdtINCAPACIDADES.Select(filtro)
                            i = d.Length
                            ' Both fields get the row count; there is no cap here, whatever the
                            ' payroll type.
                            mCONCEPTOS("DIAST").Cap1 = i
                            mCONCEPTOS("DIAST").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows in gdtFALTAS, whose worker and date columns are named cve146 and fha194, and
    ''' uses TipoCorteAusentismo instead of the incapacity setting to choose the window.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIASO short-circuits the count; its Cap1 becomes Total
                        ' unchanged, and the cap of 6 below does not apply to it.
                        If mCONCEPTOS("DIASO").Capturado Then
                            mCONCEPTOS("DIASO").Total = mCONCEPTOS("DIASO").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            ' TipoCorteAusentismo "A" selects the cut dates and any other value
                            ' the period dates; the same setting drives every gdtFALTAS and
                            ' gdtAUSENTISMOSc method below.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            ' The window start moves to FechaUltimoMov only when that date is
                            ' inside the window, inclusive.
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Selects tipo 'O' rows. The next three gdtFALTAS methods differ only
                            ' in this letter ('P', 'R', 'S') and in the concept they write.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            d = gdtFALTAS.Select(filtro)
                            i = d.Length
                            ' When the trimmed ClaveTipoNomina is "1", the count is capped at 6:
                            ' eight matching rows give 6 and five give 5. Other payroll types keep
                            ' the full count. The cap is applied before Cap1 and Total are
                            ' written, so both hold the capped value.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                i = 6
                            End If
                            mCONCEPTOS("DIASO").Cap1 = i
                            mCONCEPTOS("DIASO").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtFALTAS flow as DIASO, writing concept DIASP from tipo 'P' rows.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIASP keeps its entered Cap1 as Total.
                        If mCONCEPTOS("DIASP").Capturado Then
                            mCONCEPTOS("DIASP").Total = mCONCEPTOS("DIASP").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only the tipo letter 'P' separates these rows from the ones counted
                            ' for DIASO, DIASR and DIASS.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            d = gdtFALTAS.Select(filtro)
                            i = d.Length
                            ' The same cap of 6 for payroll type "1" applies; nine rows give 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                i = 6
                            End If
                            mCONCEPTOS("DIASP").Cap1 = i
                            mCONCEPTOS("DIASP").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtFALTAS flow, writing concept DIASR from tipo 'R' rows.
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIASR returns its entered Cap1 as Total without reading
                        ' gdtFALTAS.
                        If mCONCEPTOS("DIASR").Capturado Then
                            mCONCEPTOS("DIASR").Total = mCONCEPTOS("DIASR").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts tipo 'R' rows for this worker in the inclusive, possibly
                            ' clipped window.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            d = gdtFALTAS.Select(filtro)
                            i = d.Length
                            ' Capped at 6 for trimmed ClaveTipoNomina "1"; other types are not
                            ' capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                i = 6
                            End If
                            mCONCEPTOS("DIASR").Cap1 = i
                            mCONCEPTOS("DIASR").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtFALTAS flow, writing concept DIASS from tipo 'S' rows.
    ''' </summary>
    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIASS keeps its entered Cap1 as Total.
                        If mCONCEPTOS("DIASS").Capturado Then
                            mCONCEPTOS("DIASS").Total = mCONCEPTOS("DIASS").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts tipo 'S' rows for this worker between the two inclusive
                            ' bounds.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            d = gdtFALTAS.Select(filtro)
                            i = d.Length
                            ' The same cap applies: with ClaveTipoNomina "1", seven rows give 6 in
                            ' both Cap1 and Total.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                i = 6
                            End If
                            mCONCEPTOS("DIASS").Cap1 = i
                            mCONCEPTOS("DIASS").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads gdtAUSENTISMOSc rather than gdtFALTAS, with the same cve146 and fha194 columns, the
    ''' same TipoCorteAusentismo window and the same cap of 6 for payroll type "1".
    ''' </summary>
    Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DMAT keeps its entered Cap1 as Total and skips the lookup.
                        If mCONCEPTOS("DMAT").Capturado Then
                            mCONCEPTOS("DMAT").Total = mCONCEPTOS("DMAT").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts tipo 'K' rows in gdtAUSENTISMOSc for this worker inside the
                            ' window.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='K')"
                            d = gdtAUSENTISMOSc.Select(filtro)
                            i = d.Length
                            ' The cap is applied before Cap1 and Total are written, as in the
                            ' gdtFALTAS methods.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                i = 6
                            End If
                            mCONCEPTOS("DMAT").Cap1 = i
                            mCONCEPTOS("DMAT").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtAUSENTISMOSc flow as DMAT, writing concept DDEF from tipo 'Z' rows.
    ''' </summary>
    Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DDEF keeps its entered Cap1 as Total.
                        If mCONCEPTOS("DDEF").Capturado Then
                            mCONCEPTOS("DDEF").Total = mCONCEPTOS("DDEF").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts tipo 'Z' rows; both bounds are inclusive.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='Z')"
                            d = gdtAUSENTISMOSc.Select(filtro)
                            i = d.Length
                            ' Capped at 6 for trimmed ClaveTipoNomina "1", so both fields hold at
                            ' most 6 for that payroll type.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                i = 6
                            End If
                            mCONCEPTOS("DDEF").Cap1 = i
                            mCONCEPTOS("DDEF").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aggregates instead of counting. It reads DIASF, DIASO, DIASP, DIASR and DIASS from
    ''' mCONCEPTOS, so all five must already hold their values for this worker and period when it
    ''' runs; otherwise the sum uses whatever they held before.
    ''' </summary>
    Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' There is no Capturado check here, so DAUS is overwritten whenever
                        ' PagoVigencia is "NO"; with any other value it is left as it was.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Cap1 and Total are summed separately, so a concept whose Cap1 and
                            ' Total differ contributes differently to each. Example: DIASF 2,
                            ' DIASO 1, DIASP 0, DIASR 3 and DIASS 0 in both fields give DAUS 6 in
                            ' both. Each part is capped on its own, so the sum can exceed 6.
                            mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DIASF").Cap1 + mCONCEPTOS("DIASO").Cap1 + mCONCEPTOS("DIASP").Cap1 + mCONCEPTOS("DIASR").Cap1 + mCONCEPTOS("DIASS").Cap1
                            mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc. Unlike DMAT and DDEF, there is no cap for payroll
    ''' type "1".
    ''' </summary>
    Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIASC keeps its entered Cap1 as Total and the lookup is
                        ' skipped.
                        If mCONCEPTOS("DIASC").Capturado Then
                            mCONCEPTOS("DIASC").Total = mCONCEPTOS("DIASC").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter uses the same cve146 and fha194 columns and inclusive
                            ' window as the other gdtAUSENTISMOSc methods.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            d = gdtAUSENTISMOSc.Select(filtro)
                            i = d.Length
                            ' Only Total is written; Cap1 keeps its earlier value, unlike the
                            ' concepts above that set both fields.
                            mCONCEPTOS("DIASC").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same uncapped gdtAUSENTISMOSc flow as DIASC, writing concept DDESC from tipo 'D' rows.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DDESC keeps its entered Cap1 as Total.
                        If mCONCEPTOS("DDESC").Capturado Then
                            mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts tipo 'D' rows for this worker; every matching row adds one
                            ' day.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            d = gdtAUSENTISMOSc.Select(filtro)
                            i = d.Length
                            ' Only Total is set, with no cap, so for payroll type "1" the count
                            ' can exceed 6.
                            mCONCEPTOS("DDESC").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same uncapped gdtAUSENTISMOSc flow, writing concept DIASX from tipo 'X' rows.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DIASX keeps its entered Cap1 as Total.
                        If mCONCEPTOS("DIASX").Capturado Then
                            mCONCEPTOS("DIASX").Total = mCONCEPTOS("DIASX").Cap1
                            Exit Try
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String
                            Dim d() As DataRow
                            Dim fchInicial, fchFinal As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchInicial = mPERIODO.FechaCorteInicial
                                fchFinal = mPERIODO.FechaCorteFinal
                            Else
                                fchInicial = mPERIODO.FechaInicial
                                fchFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                                fchInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Counts tipo 'X' rows in the inclusive window after the
                            ' FechaUltimoMov clipping.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fchInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                            d = gdtAUSENTISMOSc.Select(filtro)
                            i = d.Length
                            ' Only Total is written; Cap1 is left as it was.
                            mCONCEPTOS("DIASX").Total = i
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the methods above, this one has no PagoVigencia check, so the vacation count runs
    ''' whenever DVAC is not captured, whatever that setting holds.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim i As Integer = 0
                        ' A captured DVAC keeps its entered Cap1 as Total and skips the lookup.
                        If mCONCEPTOS("DVAC").Capturado Then
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                            Exit Try
                        End If
                        Dim filtro As String
                        Dim d() As DataRow
                        Dim fchInicial, fchFinal As DateTime
                        ' TipoCorteVacaciones "A" selects the period's cut dates and any other
                        ' value the period dates, independently of the incapacity and absence
                        ' settings.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            fchInicial = mPERIODO.FechaCorteInicial
                            fchFinal = mPERIODO.FechaCorteFinal
                        Else
                            fchInicial = mPERIODO.FechaInicial
                            fchFinal = mPERIODO.FechaFinal
                        End If
                        ' The same inclusive clipping applies: a FechaUltimoMov inside the window
                        ' becomes its start.
                        If mTRABAJADOR.FechaUltimoMov >= fchInicial And mTRABAJADOR.FechaUltimoMov <= fchFinal Then
                            fchInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Filters gdtVACACIONES on CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO
                        ' 'V'. These are the column names of the incapacity table, not the
                        ' cve146/fha194 pair.
                        filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fchInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fchFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        d = gdtVACACIONES.Select(filtro)
                        i = d.Length
                        ' Only Total receives the row count, uncapped; zero matching rows give 0.
                        mCONCEPTOS("DVAC").Total = i
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

End Class
