' Computes per-worker day counts for payroll concepts by counting matching rows in shared global
' DataTables of disabilities, absences, other absences and rest days, and writes each count into
' the concept collection the caller passes in. Most methods follow one path: a hand-captured value
' wins, nothing is computed unless gPARAMS02.PagoVigencia is "NO", a date window is taken from the
' period's cut-off or regular dates, and the window is shortened to the worker's last movement.
' The method then filters the table with DataTable.Select and, for some concepts, caps the count
' at 6 for "S" categories. c_DAUS_DiasDeAusentismos instead sums six other concepts, so it must be
' called after whatever fills them. Errors are shown in a message box and not rethrown.
Partial Public Class CLS_TORVAVEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's disability rows with clasificacion 'E' inside the period window and
    ''' stores the count in both Cap1 and Total of the DINCAP concept. No return value is ever
    ''' assigned, so callers read the result from the concept collection, not from the function.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer, TotalFaltasInjus As Integer
                Dim params As String
                Dim PC As CLS_PERIODO

                ' The locals point at the caller's own collection and period objects, so every
                ' write through MCONCEPTO changes mCONCEPTOS directly.
                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                TotalFaltasInjus = 0

                ' A captured value overrides the calculation: Total copies Cap1 and the method
                ' leaves before any table is read, so disability rows are ignored for this worker.
                If MCONCEPTO("DINCAP").Capturado = True Then
                    MCONCEPTO("DINCAP").Total = MCONCEPTO("DINCAP").Cap1
                    Exit Function
                End If

                ' Only an exact "NO" enables the count; any other value leaves the concept's Cap1
                ' and Total as they were before the call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Disability concepts follow TipoCorteIncapacidades: "A" picks the period's
                    ' cut-off dates, and any other value picks the period's own start and end
                    ' dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    ' When the last movement falls inside the window, counting starts from it. For
                    ' example, a window of days 1 to 15 with a movement on day 5 becomes days 5 to
                    ' 15. A movement outside the window leaves the window unchanged.
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov

                    ' The filter matches the trimmed worker key, FECHA between both bounds
                    ' inclusive (embedded as dd/MM/yyyy text), tipo 'I' and clasificacion 'E'.
                    ' Trimming the key keeps padded keys from failing the equality test.
                    params = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "')" & _
                        " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='I') and (clasificacion = 'E')"

                    Dim Registros() As DataRow = gdtINCAPACIDADES.Select(params)

                    ' Each matching row counts as one day, so two rows for the same date add two
                    ' to the count.
                    TotalFaltasJusti = Registros.Length

                    ' When the category's first character is "S", the count is capped at 6: for
                    ' example, 8 rows give 6 and 4 rows stay 4. Here the category is trimmed
                    ' first, so a leading blank before the "S" still triggers the cap.
                    If Mid(PC.Categoria.Trim, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If

                    ' Cap1 and Total both receive the computed count, so after this line Cap1 no
                    ' longer holds any earlier value.
                    MCONCEPTO("DINCAP").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DINCAP").Total = TotalFaltasJusti
                End If

                Exit Function
            End With
        Catch ex As Exception
            ' The exception is only displayed, prefixed with the method name, and the caller goes
            ' on. Anything written to the concept before the failure stays.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DINCAP_DiasIncapacidadEG, but it counts disability rows with clasificacion
    ''' 'M' and writes the result into the DIASM concept.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO

                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0

                If MCONCEPTO("DIASM").Capturado = True Then
                    MCONCEPTO("DIASM").Total = MCONCEPTO("DIASM").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' As for the other disability concepts, the window follows
                    ' TipoCorteIncapacidades rather than TipoCorteAusentismo.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov

                    params = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "')" & _
                        " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='I') and (clasificacion = 'M')"

                    Dim Registros() As DataRow
                    Registros = gdtINCAPACIDADES.Select(params)
                    TotalFaltasJusti = Registros.Length

                    ' The category is not trimmed here, so the cap of 6 applies only when "S" is
                    ' the very first character, with no leading blank.
                    If Mid(PC.Categoria, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If

                    MCONCEPTO("DIASM").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DIASM").Total = TotalFaltasJusti
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow again for disability rows with clasificacion 'T', stored in DIAST. The window
    ''' choice also follows TipoCorteIncapacidades, and the untrimmed "S" category cap applies.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO

                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                ' A captured DIAST value is copied from Cap1 to Total and ends the method before
                ' any table lookup.
                If MCONCEPTO("DIAST").Capturado = True Then
                    MCONCEPTO("DIAST").Total = MCONCEPTO("DIAST").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov

                    params = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "')" & _
                        " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='I') and (clasificacion = 'T')"

                    Dim Registros() As DataRow = gdtINCAPACIDADES.Select(params)
                    TotalFaltasJusti = Registros.Length

                    If Mid(PC.Categoria, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If

                    MCONCEPTO("DIAST").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DIAST").Total = TotalFaltasJusti
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Counts rows of tipo 'O' in the absences table gdtFALTAS into DIASO. This concept's window
    ''' follows TipoCorteAusentismo, as every absence method below does.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DIASO").Capturado = True Then
                    MCONCEPTO("DIASO").Total = MCONCEPTO("DIASO").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut-off dates and any other value selects the
                    ' period dates. This setting is independent of the one the disability methods
                    ' use, so the two groups can count over different windows.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov


                    ' The absences table identifies the worker by cve146 and the day by fha194.
                    ' Both bounds are inclusive and embedded as dd/MM/yyyy text.
                    params = "(cve146='" & .Clave.Trim & "')" & _
                        " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='O')"


                    Dim Registros() As DataRow = gdtFALTAS.Select(params)
                    TotalFaltasJusti = Registros.Length
                    If Mid(PC.Categoria, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If

                    ' The capped count goes into both Cap1 and Total, which
                    ' c_DAUS_DiasDeAusentismos later sums.
                    MCONCEPTO("DIASO").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DIASO").Total = TotalFaltasJusti

                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence rows of tipo 'P' in gdtFALTAS into DIASP, with the same capture check,
    ''' window, clipping and cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DIASP").Capturado = True Then
                    MCONCEPTO("DIASP").Total = MCONCEPTO("DIASP").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov


                    params = "(cve146='" & .Clave.Trim & "')" & _
                        " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='P')"

                    Dim Registros() As DataRow = gdtFALTAS.Select(params)
                    TotalFaltasJusti = Registros.Length
                    If Mid(PC.Categoria, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If

                    ' Both fields are written here because c_DAUS_DiasDeAusentismos adds DIASP's
                    ' Cap1 and Total separately.
                    MCONCEPTO("DIASP").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DIASP").Total = TotalFaltasJusti
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence rows of tipo 'R' in gdtFALTAS into DIASR, using the same window rules and the
    ''' cap of 6 for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DIASR").Capturado = True Then
                    MCONCEPTO("DIASR").Total = MCONCEPTO("DIASR").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov


                    params = "(cve146='" & .Clave.Trim & "')" & _
                        " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='R')"

                    Dim Registros() As DataRow = gdtFALTAS.Select(params)
                    TotalFaltasJusti = Registros.Length
                    If Mid(PC.Categoria, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If
                    ' DIASR's Cap1 and Total feed the DAUS sums, so this method must run before
                    ' c_DAUS_DiasDeAusentismos for the sum to include it.
                    MCONCEPTO("DIASR").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DIASR").Total = TotalFaltasJusti
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of tipo 'S' in gdtFALTAS into DIASS. The filter's tipo letter is the
    ''' only thing that distinguishes it from the DIASO, DIASP and DIASR methods.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DIASS").Capturado = True Then
                    MCONCEPTO("DIASS").Total = MCONCEPTO("DIASS").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov

                    params = "(cve146='" & .Clave.Trim & "')" & _
                        " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='S')"
                    Dim Registros() As DataRow = gdtFALTAS.Select(params)
                    TotalFaltasJusti = Registros.Length
                    If Mid(PC.Categoria, 1, 1) = "S" And TotalFaltasJusti > 6 Then
                        TotalFaltasJusti = 6
                    End If
                    MCONCEPTO("DIASS").Cap1 = TotalFaltasJusti
                    MCONCEPTO("DIASS").Total = TotalFaltasJusti
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds DAUS by adding six other concepts instead of querying a table. It has no Capturado
    ''' check, so whenever PagoVigencia is "NO" both of its fields are overwritten, even if DAUS was
    ''' captured by hand.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO

                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov

                    ' The result is only as current as the six concepts at call time, so this must
                    ' run after every method that fills DIASF, DIASO, DIASP, DIASR, DIASS and
                    ' DIASJ. For example, DIASF 2 plus DIASR 1, with the others at 0, gives DAUS
                    ' 3.
                    MCONCEPTO("DAUS").Cap1 = MCONCEPTO("DIASF").Cap1 + MCONCEPTO("DIASO").Cap1 + MCONCEPTO("DIASP").Cap1 + MCONCEPTO("DIASR").Cap1 + MCONCEPTO("DIASS").Cap1 + MCONCEPTO("DIASJ").Cap1
                    ' Total is summed on its own, so it differs from Cap1 whenever any source
                    ' concept's Cap1 and Total differ, as happens with a captured concept whose
                    ' Cap1 was changed after it was copied.
                    MCONCEPTO("DAUS").Total = MCONCEPTO("DIASF").Total + MCONCEPTO("DIASO").Total + MCONCEPTO("DIASP").Total + MCONCEPTO("DIASR").Total + MCONCEPTO("DIASS").Total + MCONCEPTO("DIASJ").Total
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'C' in gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS methods, it
    ''' writes only Total and applies no cap for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DIASC").Capturado = True Then
                    MCONCEPTO("DIASC").Total = MCONCEPTO("DIASC").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov


                    ' gdtAUSENTISMOSc is filtered on the same cve146 and fha194 columns as
                    ' gdtFALTAS, with inclusive bounds.
                    params = "(cve146='" & .Clave.Trim & "')" & _
                        " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='C')"

                    Dim Registros() As DataRow = gdtAUSENTISMOSc.Select(params)
                    ' Cap1 keeps whatever value it had, so after a computed run Cap1 and Total of
                    ' DIASC can differ.
                    MCONCEPTO("DIASC").Total = Registros.Length

                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc into DDESC, with the same capture check and
    ''' window clipping as DIASC. Only Total is written and no cap applies.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DDESC").Capturado = True Then
                    MCONCEPTO("DDESC").Total = MCONCEPTO("DDESC").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov


                    params = "(cve146='" & .Clave.Trim & "')" & _
                        " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo ='D')"

                    Dim Registros() As DataRow = gdtAUSENTISMOSc.Select(params)
                    ' Each matching row adds one day, so 3 rows in the window give a Total of 3,
                    ' whatever the worker's category.
                    MCONCEPTO("DDESC").Total = Registros.Length

                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's rows in gdtDESCANSOSANTI whose CLAVE_AUSENTISMO is 'X' and stores the
    ''' count in DIASX's Total. A captured value still takes precedence, and PagoVigencia must be
    ''' "NO".
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim MCONCEPTO As CLS_COLLECTION_CONCEPTOS 'Por Simplicidad
                Dim FechaFinal As Date, FechaInicial As Date 'Fechas para El Calculo de las faltas
                Dim TotalFaltasJusti As Integer
                Dim params As String
                Dim PC As CLS_PERIODO


                MCONCEPTO = mCONCEPTOS
                PC = mPERIODO
                TotalFaltasJusti = 0
                If MCONCEPTO("DIASX").Capturado = True Then
                    MCONCEPTO("DIASX").Total = MCONCEPTO("DIASX").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PC.FechaCorteInicial
                        FechaFinal = PC.FechaCorteFinal
                    Else
                        FechaInicial = PC.FechaInicial
                        FechaFinal = PC.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then FechaInicial = .FechaUltimoMov

                    ' The filter holds only the trimmed worker key and the absence key, with no
                    ' date condition, so every matching row in gdtDESCANSOSANTI counts regardless
                    ' of the window computed above.
                    params = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "')" & _
                                     " and (CLAVE_AUSENTISMO ='X')"

                    Dim Registros() As DataRow = gdtDESCANSOSANTI.Select(params)
                    ' Only Total is set and no cap applies, so Cap1 of DIASX keeps its previous
                    ' value.
                    MCONCEPTO("DIASX").Total = Registros.Length

                End If
                Exit Function
            End With
        Catch ex As Exception
            ' The error is only shown, so on failure DIASX's Total keeps its prior value.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

End Class
