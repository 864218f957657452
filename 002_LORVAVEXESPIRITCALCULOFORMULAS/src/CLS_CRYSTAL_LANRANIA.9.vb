' Counts, for one worker and one pay period, the absence, leave and incapacity days held in shared
' in-memory tables, and stores each count on a named concept of the supplied concept collection.
' Every counting method follows the same path. A concept marked as captured keeps its typed value.
' Otherwise a date window is chosen from global parameters, moved to start at the worker's last
' movement date when that date falls inside it, and used to filter table rows; the row count
' becomes the concept's Cap1 and Total. No method returns a value, so results reach later steps
' only through the collection, and the DAUS method reads the DIASF, DIASO, DIASP, DIASR and DIASS
' concepts, so it must run after theirs.
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_PARAMETROS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MINETRA.BASES
Imports MINETRA.BASES.NOMINA

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region "AUSENTISMOS"

    ''' <summary>
    ''' Counts rows of tipo F in gdtFALTAS for the worker inside the period window and writes the
    ''' count to DIASF. When DIASF is not captured and PagoVigencia is not "NO", DIASF keeps
    ''' whatever it held before the call.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDiasF As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        ' The innermost With is mPERIODO, so the bare .FechaCorteInicial, .FechaCorteFinal,
        ' .FechaInicial and .FechaFinal members below belong to the period, not to the worker or
        ' the concept collection.
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDiasF = 0
                    Try
                        ' A captured concept holds a hand-typed value in Cap1, and Total simply
                        ' copies it. No date filter or six-day cap is applied, so a captured 9
                        ' stays 9 whatever the payroll type.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' When PagoVigencia is anything other than "NO", the whole count is
                            ' skipped and neither Cap1 nor Total is written.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any
                                ' other value, including an empty one, falls back to the period's
                                ' own initial and final dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                ' Both bounds are inclusive. For example, a window of 01/03 to
                                ' 15/03 with a last movement on 10/03 counts only 10/03 through
                                ' 15/03, while a last movement on 20/02 or 20/03 leaves the window
                                ' unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches the trimmed worker key against cve146, writes
                                ' the window bounds on fha194 as dd/MM/yyyy text literals, and
                                ' limits tipo to F.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' DataTable.Select returns the matching rows as an array, so an
                                ' empty match yields a zero-length array rather than Nothing, and
                                ' the count below becomes 0.
                                vRows = gdtFALTAS.Select(vSql)
                                ' Each matching row adds one day, so two rows on the same date
                                ' count as two days.
                                vNumDiasF = vRows.Length

                                ' For payroll type "1" (after trimming), the count is capped at 6:
                                ' 8 matching rows become 6, while 5 stay 5. Other payroll types
                                ' are never capped here.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDiasF > 6 Then
                                    vNumDiasF = 6
                                End If

                                ' Cap1 and Total receive the same computed value, and the DAUS
                                ' method later adds both up separately.
                                mCONCEPTOS.Item("DIASF").Cap1 = vNumDiasF
                                mCONCEPTOS.Item("DIASF").Total = vNumDiasF
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception raised while reading the table or the collection is shown
                        ' in a message box and swallowed. The run goes on, and if the failure came
                        ' between the two assignments, Cap1 may already hold the new count while
                        ' Total does not.
                        MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts rows of tipo PP in gdtAUSENTISMOSc into DPXP. Unlike the gdtFALTAS counts, it has no
    ''' PagoVigencia check and no six-day cap, so it recounts on every run where DPXP is not
    ''' captured, and the result can exceed 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDPXP As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDPXP = 0
                    Try
                        ' As for the other concepts, a captured DPXP only copies Cap1 into Total.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The window is chosen by TipoCorteAusentismo, exactly as for DIASF,
                            ' even though the rows come from a different table.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vFechaInicio = .FechaCorteInicial
                                vFechaFin = .FechaCorteFinal
                            Else
                                vFechaInicio = .FechaInicial
                                vFechaFin = .FechaFinal
                            End If

                            ' The same inclusive last-movement rule applies: a date inside the
                            ' window becomes its new start.
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                vFechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter has the same cve146/fha194 shape as the gdtFALTAS
                            ' queries, so gdtAUSENTISMOSc must expose those column names and a
                            ' tipo column, or Select raises an error that the Catch reports.
                            vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            vRows = gdtAUSENTISMOSc.Select(vSql)
                            vNumDPXP = vRows.Length

                            ' The raw row count is stored in both Cap1 and Total. For example, 9
                            ' matching rows give 9 even for payroll type "1".
                            mCONCEPTOS.Item("DPXP").Cap1 = vNumDPXP
                            mCONCEPTOS.Item("DPXP").Total = vNumDPXP
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDINCAP As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDINCAP = 0
                    Try
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Incapacity counts take their window from TipoCorteIncapacidades
                                ' rather than TipoCorteAusentismo, so absence concepts and
                                ' incapacity concepts can use different windows in the same
                                ' period.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                vSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' All three incapacity methods query this same table with the same
                                ' window, so a single row is counted by at most one of them.
                                vRows = gdtINCAPACIDADES.Select(vSql)
                                vNumDINCAP = vRows.Length

                                ' The cap works as for DIASF: 7 incapacity rows in a window for
                                ' payroll type "1" are stored as 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDINCAP > 6 Then
                                    vNumDINCAP = 6
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = vNumDINCAP
                                mCONCEPTOS.Item("DINCAP").Total = vNumDINCAP
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIASM As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIASM = 0
                    Try
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only clasificacion M differs from the DINCAP filter.
                                vSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                vRows = gdtINCAPACIDADES.Select(vSql)
                                vNumDIASM = vRows.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDIASM > 6 Then
                                    vNumDIASM = 6
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = vNumDIASM
                                mCONCEPTOS.Item("DIASM").Total = vNumDIASM
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIAST As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIAST = 0
                    Try
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only clasificacion T differs from the DINCAP and DIASM filters.
                                vSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                vRows = gdtINCAPACIDADES.Select(vSql)
                                vNumDIAST = vRows.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDIAST > 6 Then
                                    vNumDIAST = 6
                                End If

                                mCONCEPTOS.Item("DIAST").Cap1 = vNumDIAST
                                mCONCEPTOS.Item("DIAST").Total = vNumDIAST
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts rows of tipo O in gdtFALTAS into DIASO, with the same gate, window and cap as DIASF.
    ''' The result is one of the five terms DAUS adds up.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIASO As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIASO = 0
                    Try
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only tipo O differs from the DIASF filter, so a row counted here
                                ' is never also counted under F, P, R or S.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                                vRows = gdtFALTAS.Select(vSql)
                                vNumDIASO = vRows.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDIASO > 6 Then
                                    vNumDIASO = 6
                                End If

                                mCONCEPTOS.Item("DIASO").Cap1 = vNumDIASO
                                mCONCEPTOS.Item("DIASO").Total = vNumDIASO
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts rows of tipo P in gdtFALTAS into DIASP, with the same gate, window and cap as DIASF.
    ''' It feeds the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIASP As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIASP = 0
                    Try
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only tipo P differs from the DIASF filter. Note that the PP rows
                                ' used by DPXP live in gdtAUSENTISMOSc, not in this table.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                                vRows = gdtFALTAS.Select(vSql)
                                vNumDIASP = vRows.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDIASP > 6 Then
                                    vNumDIASP = 6
                                End If

                                mCONCEPTOS.Item("DIASP").Cap1 = vNumDIASP
                                mCONCEPTOS.Item("DIASP").Total = vNumDIASP
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts rows of tipo R in gdtFALTAS into DIASR. Each row counts as one unit, with the same
    ''' gate, window and six-day cap as DIASF, and the result feeds the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIASR As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIASR = 0
                    Try
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only tipo R differs from the DIASF filter.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                                vRows = gdtFALTAS.Select(vSql)
                                vNumDIASR = vRows.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDIASR > 6 Then
                                    vNumDIASR = 6
                                End If

                                mCONCEPTOS.Item("DIASR").Cap1 = vNumDIASR
                                mCONCEPTOS.Item("DIASR").Total = vNumDIASR
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts rows of tipo S in gdtFALTAS into DIASS, with the same gate, window and cap as DIASF.
    ''' It is the last of the five DAUS terms.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIASS As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIASS = 0
                    Try
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only tipo S differs from the DIASF filter.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                                vRows = gdtFALTAS.Select(vSql)
                                vNumDIASS = vRows.Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNumDIASS > 6 Then
                                    vNumDIASS = 6
                                End If

                                mCONCEPTOS.Item("DIASS").Cap1 = vNumDIASS
                                mCONCEPTOS.Item("DIASS").Total = vNumDIASS
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Builds DAUS by adding the five concepts filled from gdtFALTAS, and queries no table itself.
    ''' Because it reads whatever DIASF, DIASO, DIASP, DIASR and DIASS hold, their methods must run
    ''' first in the same pass. DAUS has no captured branch, so it is overwritten whenever
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDAUS As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDAUS = 0
                    Try
                        ' With PagoVigencia other than "NO", DAUS keeps its previous Cap1 and
                        ' Total, just as its uncaptured source concepts keep theirs.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vFechaInicio = .FechaCorteInicial
                                vFechaFin = .FechaCorteFinal
                            Else
                                vFechaInicio = .FechaInicial
                                vFechaFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                vFechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' Cap1 and Total are summed separately. For example, DIASF 2, DIASO 0,
                            ' DIASP 1, DIASR 3 and DIASS 0 give 6. DPXP, DIASC and the incapacity
                            ' concepts are not part of the sum. For payroll type "1", with no
                            ' source captured, each term is at most 6, so DAUS can reach 30.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Each source's Total equals its Cap1 whenever that source was
                            ' captured or counted in this pass, so the two sums agree in those
                            ' cases.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts rows of tipo C in gdtAUSENTISMOSc into DIASC. It is gated by PagoVigencia and
    ''' windowed by TipoCorteAusentismo, but has no six-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNumDIASC As Integer
        Dim vFechaInicio As Date
        Dim vFechaFin As Date
        Dim vRows As DataRow()
        Dim vSql As String
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    vNumDIASC = 0
                    Try
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = .FechaCorteInicial
                                    vFechaFin = .FechaCorteFinal
                                Else
                                    vFechaInicio = .FechaInicial
                                    vFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then
                                    vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter has the same shape as the DPXP query, with tipo C
                                ' instead of PP, so a single row is counted by at most one of the
                                ' two.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                                vRows = gdtAUSENTISMOSc.Select(vSql)
                                vNumDIASC = vRows.Length

                                ' Only Total is written here, and Cap1 keeps whatever value it had
                                ' before, so after an uncaptured count DIASC's Cap1 and Total can
                                ' differ, for example Cap1 0 and Total 3.
                                mCONCEPTOS.Item("DIASC").Total = vNumDIASC
                            End If
                        End If
                    Catch ex As Exception
                        ' The method name in the message identifies which count failed, since
                        ' every method shows its errors in the same way.
                        MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

#End Region

End Class
