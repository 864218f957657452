' Most methods count one kind of absence or disability day for one worker in one pay period and
' store that count in a concept of mCONCEPTOS. They read from the global tables gdtFALTAS,
' gdtAUSENTISMOSc and gdtINCAPACIDADES. A hand-captured concept keeps its entered Cap1 as Total.
' Otherwise a date window is taken from the period, shortened to the worker's last movement, and
' the matching rows are counted as days. c_DAUS_DiasDeAusentismos adds five of these counts, so it
' must run after them. Results live only in the collection, because the functions set no return
' value.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_LOCAL.CLS_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_LOCAL.CLS_MTTO
Imports LORVAVEX.ESPIRIT.MOD_LOCAL.MOD_CLASES
Imports LORVAVEX.ESPIRIT.MOD_LOCAL.MODULO_CALCULO

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

#Region "12 FIN CRITERIOS"

    ''' <summary>
    ''' Counts unjustified-absence rows (tipo 'F') in gdtFALTAS into DIASF. Example: the window runs
    ''' from day 1 to day 15 and the last movement is on day 10. Only rows dated day 10 through day
    ''' 15 count. If 8 such rows exist and the payroll type is "1", the stored value is 6.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception is caught and shown, and the method ends normally. Assignments made before
        ' the failure stay in the collection, so DIASF may be left partly updated.
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                ' Capturado marks a hand-entered value. Total simply mirrors Cap1, and no table is
                ' read, whatever PagoVigencia says.
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut dates. Any other value uses the period's
                    ' ordinary start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    ' Only a last-movement date inside the window moves the start forward, which
                    ' drops rows dated before the worker's latest movement. A date outside the
                    ' window leaves it unchanged. The end bound always stays vFf, and both bounds
                    ' are inclusive.
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    ' Single quotes in the worker key are doubled so it stays one literal inside
                    ' the DataTable.Select filter. Dates are written as dd/MM/yyyy text.
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='F')"
                    ' Each matching row counts as one day, so no match gives 0.
                    Dim vRows() As DataRow = gdtFALTAS.Select(vQuery) : vDias = vRows.Length
                    ' Only payroll type "1" is capped at 6 days. Every other payroll type keeps
                    ' the full count.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    ' Cap1 is written as well as Total because c_DAUS_DiasDeAusentismos sums the
                    ' Cap1 fields too.
                    .Item("DIASF").Cap1 = vDias : .Item("DIASF").Total = vDias
                End If
            End With
        Catch ex As Exception
            ' The method name is prefixed to the message so the failing concept can be identified.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    'conceptoB006
    Public Overridable Function c_DPXP_DiasPermisoPaternidad _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'PP' rows in gdtAUSENTISMOSc into DPXP. Unlike its neighbours it never tests
        ' PagoVigencia and applies no 6-day cap. A non-captured DPXP is therefore always
        ' recomputed and can exceed 6 on payroll type "1".
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' The window follows the absence cut setting, just like the gdtFALTAS
                    ' counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='PP')"
                    ' gdtAUSENTISMOSc is filtered with the same cve146 and fha194 column names
                    ' used for gdtFALTAS.
                    Dim vRows() As DataRow = gdtAUSENTISMOSc.Select(vQuery) : vDias = vRows.Length
                    .Item("DPXP").Cap1 = vDias : .Item("DPXP").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts disability rows with tipo 'I' and clasificacion 'E' in gdtINCAPACIDADES into DINCAP.
    ''' This table is keyed by CLAVE_TRABAJADOR and FECHA instead of cve146 and fha194.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    ' Disability concepts take their window from TipoCorteIncapacidades, not
                    ' TipoCorteAusentismo. The two settings can therefore give absences and
                    ' disabilities different windows in the same period.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    ' Two conditions on type must both hold: tipo 'I' and the classification
                    ' letter that separates the three disability concepts.
                    Dim vQuery As String = _
                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(FECHA>='" & Format(vFi, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='I') and (clasificacion = 'E')"
                    Dim vRows() As DataRow = gdtINCAPACIDADES.Select(vQuery) : vDias = vRows.Length
                    ' The same 6-day cap for payroll type "1" as in the absence counters.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DINCAP").Cap1 = vDias : .Item("DINCAP").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same path as c_DINCAP_DiasIncapacidadEG, but it selects clasificacion 'M' and stores the
    ''' count in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    ' The last movement can shorten the window here too. A disability that began
                    ' before the movement date contributes only its rows on or after that date.
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(FECHA>='" & Format(vFi, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='I') and (clasificacion = 'M')"
                    Dim vRows() As DataRow = gdtINCAPACIDADES.Select(vQuery) : vDias = vRows.Length
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DIASM").Cap1 = vDias : .Item("DIASM").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same path as the other disability counters, but it selects clasificacion 'T' and stores the
    ''' count in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(FECHA>='" & Format(vFi, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='I') and (clasificacion = 'T')"
                    Dim vRows() As DataRow = gdtINCAPACIDADES.Select(vQuery) : vDias = vRows.Length
                    ' With 9 rows in the window on payroll type "1", DIAST becomes 6. On any other
                    ' payroll type it stays 9.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DIAST").Cap1 = vDias : .Item("DIAST").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    'conceptoB040


    Public Overridable Function c_DIASO_DiasPermisoSolidario _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'O' rows in gdtFALTAS into DIASO. DIASO is one of the five inputs summed by
        ' c_DAUS_DiasDeAusentismos.
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    ' The movement-date adjustment matches the other counters, so DIASO covers the
                    ' same span as DIASF when both use absence cut dates.
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='O')"
                    Dim vRows() As DataRow = gdtFALTAS.Select(vQuery) : vDias = vRows.Length
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DIASO").Cap1 = vDias : .Item("DIASO").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts tipo 'P' rows in gdtFALTAS into DIASP. DIASP is another input of the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='P')"
                    Dim vRows() As DataRow = gdtFALTAS.Select(vQuery) : vDias = vRows.Length
                    ' The cap applies to each concept separately, so five concepts on payroll type
                    ' "1" can add up to 30 in DAUS.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DIASP").Cap1 = vDias : .Item("DIASP").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts tipo 'R' rows in gdtFALTAS into DIASR. Each row counts as one unit, exactly like an
    ''' absence day.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='R')"
                    Dim vRows() As DataRow = gdtFALTAS.Select(vQuery) : vDias = vRows.Length
                    ' The 6-unit cap for payroll type "1" applies here as well.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DIASR").Cap1 = vDias : .Item("DIASR").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts tipo 'S' rows in gdtFALTAS into DIASS. This is the last of the five concepts feeding
    ''' DAUS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='S')"
                    ' Because tipo picks one code, a gdtFALTAS row is counted by at most one of
                    ' the F, O, P, R and S counters.
                    Dim vRows() As DataRow = gdtFALTAS.Select(vQuery) : vDias = vRows.Length
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6
                    .Item("DIASS").Cap1 = vDias : .Item("DIASS").Total = vDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    'conceptoB041

    Public Overridable Function c_DAUS_DiasDeAusentismos _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Reads no table. It adds the DIASF, DIASO, DIASP, DIASR and DIASS concepts, so they must
        ' already be filled for this worker. Example: counts of 2, 0, 1, 3 and 0 give DAUS = 6.
        ' There is no Capturado test, so a hand-entered DAUS is overwritten whenever PagoVigencia
        ' is "NO". Otherwise DAUS is left alone.
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    ' Cap1 and Total are summed separately. Each side of DAUS therefore reflects
                    ' the matching field of the five components, including captured ones, whose
                    ' Total was set to Cap1.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + _
                                        .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1 'SUMA DE DIJ
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + _
                                        .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total 'SUMA DE DIJ
                End If
            End With
        Catch ex As Exception
            ' A failure here leaves DAUS with whatever part of the assignment had already
            ' completed.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    'conceptoB042


    Public Overridable Function c_DIASC_DiasPermisoConSueldo _
           (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'C' rows in gdtAUSENTISMOSc. Only Total receives the count, and Cap1 keeps
        ' its earlier value. No 6-day cap applies. DIASC is not among the concepts summed into
        ' DAUS.
        Try
            Dim vFi As Date, vFf As Date : Dim vDias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASC").Capturado Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    ' The window follows the absence cut setting, the same as the gdtFALTAS
                    ' counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFi = mPERIODO.FechaCorteInicial : vFf = mPERIODO.FechaCorteFinal
                    Else
                        vFi = mPERIODO.FechaInicial : vFf = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFi And mTRABAJADOR.FechaUltimoMov <= vFf Then vFi = mTRABAJADOR.FechaUltimoMov
                    Dim vQuery As String = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(vFi, "dd/MM/yyyy") & "' and fha194<='" & Format(vFf, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='C')"
                    ' Each gdtAUSENTISMOSc row of tipo 'C' inside the window counts as one day.
                    Dim vRows() As DataRow = gdtAUSENTISMOSc.Select(vQuery) : vDias = vRows.Length
                    .Item("DIASC").Total = vDias

                End If
            End With
        Catch ex As Exception
            ' As in the other methods, the error is only reported, so Total keeps its previous
            ' value if the Select fails.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


#End Region
End Class
