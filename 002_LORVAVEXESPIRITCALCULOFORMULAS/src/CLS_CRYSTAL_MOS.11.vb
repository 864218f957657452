' Computes, for one worker and one payroll period, day counts for absence-related concepts:
' unjustified absences, paternity leave, three kinds of incapacity, solidarity leave, unpaid
' leave, tardiness, suspension and paid leave, plus a combined absence total. Most methods follow
' the same path. A concept marked as captured keeps its entered Cap1 as Total. Otherwise a date
' window is chosen from the period's cut-off dates or its regular dates, and its start is moved up
' to the worker's last movement date when that date falls inside it. The rows in a global
' DataTable that match the worker, the window and a type code are then counted, and that count is
' written into the shared concept collection. c_DAUS_DiasDeAusentismos reads five of those
' results, so it must run after the methods that fill them.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts rows of type 'F' in gdtFALTAS for the worker and writes the count to the DIASF
    ''' concept. The function sets no return value, so it yields Nothing on every path, and callers
    ''' work through the concept collection it mutates.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de faltas injustificadas

        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                ' A captured (manually entered) value wins: Cap1 is copied into Total and no table
                ' lookup happens, so the count is never recomputed over a captured entry.
                If mCONCEPTO("DIASF").Capturado Then
                    mCONCEPTO("DIASF").Total = mCONCEPTO("DIASF").Cap1
                    Exit Function
                End If
                ' When PagoVigencia is anything other than "NO", nothing is written here, and Cap1
                ' and Total keep whatever values they already held.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    ' A setting of "A" selects the period's cut-off dates as the window; any other
                    ' value selects the period's regular start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    ' Example: with a window of 01/06 to 15/06 and a last movement on 10/06,
                    ' counting starts on 10/06. A last movement on 20/05 lies outside the window
                    ' and leaves the start at 01/06. Both ends of the test are inclusive.
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTFaltas() As DataRow
                    ' The filter is built by string concatenation from the trimmed worker key and
                    ' dates written day/month/year, and both bounds are inclusive. Each matching
                    ' row counts as one day, so two rows on the same date add two.
                    mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='F')"
                    mDTFaltas = gdtFALTAS.Select(mCriterio)
                    mCant = mDTFaltas.Length

                    ' Weekly cap example: 8 matching rows for payroll type "1" give 6, while other
                    ' payroll types are not capped. The type key is trimmed first, so " 1" also
                    ' matches.
                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    ' Cap1 and Total receive the same count, and c_DAUS_DiasDeAusentismos later
                    ' sums each of the two fields separately.
                    mCONCEPTO("DIASF").Cap1 = mCant
                    mCONCEPTO("DIASF").Total = mCant
                End If
            End With

        Catch ex As Exception
            ' Any exception is shown in a message box prefixed with the method name and is not
            ' rethrown. The caller carries on, and the concept keeps whatever was assigned before
            ' the failure.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'PP' in gdtAUSENTISMOSc for DPXP. Unlike the sibling methods, it runs
    ''' whatever PagoVigencia holds and applies no cap of 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de permisos de paternidad 

        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DPXP").Capturado Then
                    mCONCEPTO("DPXP").Total = mCONCEPTO("DPXP").Cap1
                    Exit Function
                End If

                Dim mDDMovFecha As DateTime
                Dim mDHMovFecha As DateTime
                ' Leave days follow the absence cut-off setting (TipoCorteAusentismo), not the
                ' incapacity one.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mDDMovFecha = mPER.FechaCorteInicial
                    mDHMovFecha = mPER.FechaCorteFinal
                Else
                    mDDMovFecha = mPER.FechaInicial
                    mDHMovFecha = mPER.FechaFinal
                End If
                If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                    mDDMovFecha = .FechaUltimoMov
                End If

                Dim mCriterio As String
                Dim mDTAusentismos() As DataRow

                ' The filter uses the same column names as the gdtFALTAS queries but runs against
                ' gdtAUSENTISMOSc, so the type code 'PP' must exist in that table.
                mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='PP')"
                mDTAusentismos = gdtAUSENTISMOSc.Select(mCriterio)
                mCant = mDTAusentismos.Length
                ' The count is stored without the payroll-type-"1" cap the other absence counts
                ' apply.
                mCONCEPTO("DPXP").Cap1 = mCant
                mCONCEPTO("DPXP").Total = mCant
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts illness incapacity days: rows in gdtINCAPACIDADES with tipo 'I' and clasificacion
    ''' 'E', stored in DINCAP under the same captured, PagoVigencia and cap rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Incapacidades por enfermedad general

        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DINCAP").Capturado Then
                    mCONCEPTO("DINCAP").Total = mCONCEPTO("DINCAP").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    ' The three incapacity methods take their window from TipoCorteIncapacidades,
                    ' so incapacities can use cut-off dates while absences use period dates, or
                    ' the other way round.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTIncapacidades() As DataRow
                    ' This table uses the columns CLAVE_TRABAJADOR and FECHA in place of cve146
                    ' and fha194. A row must match both tipo and clasificacion to be counted.
                    mCriterio = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    mDTIncapacidades = gdtINCAPACIDADES.Select(mCriterio)
                    mCant = mDTIncapacidades.Length
                    ' Same cap as the absence counts: more than 6 days becomes 6 only for payroll
                    ' type "1".
                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DINCAP").Cap1 = mCant
                    mCONCEPTO("DINCAP").Total = mCant
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure as c_DINCAP_DiasIncapacidadEG, but it counts clasificacion 'M' and writes to
    ''' DIASM. Only the classification letter and the concept key differ.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Incapacidades por maternidad
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIASM").Capturado Then
                    mCONCEPTO("DIASM").Total = mCONCEPTO("DIASM").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTIncapacidades() As DataRow
                    ' Only clasificacion 'M' rows are counted here, so an incapacity row is
                    ' tallied by exactly one of the three incapacity methods according to its
                    ' letter.
                    mCriterio = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    mDTIncapacidades = gdtINCAPACIDADES.Select(mCriterio)
                    mCant = mDTIncapacidades.Length
                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DIASM").Cap1 = mCant
                    mCONCEPTO("DIASM").Total = mCant
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure as the other incapacity methods, counting clasificacion 'T' into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Incapacidades por Riesgos de trabajo
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIAST").Capturado Then
                    mCONCEPTO("DIAST").Total = mCONCEPTO("DIAST").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTIncapacidades() As DataRow
                    ' Rows with tipo 'I' whose clasificacion is not 'E', 'M' or 'T' are not
                    ' counted by any of the three incapacity methods.
                    mCriterio = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    mDTIncapacidades = gdtINCAPACIDADES.Select(mCriterio)
                    mCant = mDTIncapacidades.Length
                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DIAST").Cap1 = mCant
                    mCONCEPTO("DIAST").Total = mCant
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS into DIASO. It shares the table with DIASF, DIASP,
    ''' DIASR and DIASS, and only the tipo code separates them.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de permisos solidarios (Ausentismos)
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIASO").Capturado Then
                    mCONCEPTO("DIASO").Total = mCONCEPTO("DIASO").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTAusentismos() As DataRow

                    mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='O')"
                    ' Counts only rows whose tipo is exactly 'O'.
                    mDTAusentismos = gdtFALTAS.Select(mCriterio)
                    mCant = mDTAusentismos.Length

                    ' The cap is applied per concept, so for payroll type "1" each absence type
                    ' can reach 6 on its own.
                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DIASO").Cap1 = mCant
                    mCONCEPTO("DIASO").Total = mCant
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'P' in gdtFALTAS into DIASP, with the same captured, PagoVigencia and
    ''' cap rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de permisos sin Sueldo
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIASP").Capturado Then
                    mCONCEPTO("DIASP").Total = mCONCEPTO("DIASP").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTAusentismos() As DataRow

                    ' tipo is compared for equality, so 'P' does not match the paternity code
                    ' 'PP'.
                    mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='P')"
                    mDTAusentismos = gdtFALTAS.Select(mCriterio)
                    mCant = mDTAusentismos.Length

                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DIASP").Cap1 = mCant
                    mCONCEPTO("DIASP").Total = mCant
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'R' in gdtFALTAS into DIASR. Each matching row adds one, so several rows
    ''' on one date are all counted.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Retardos
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIASR").Capturado Then
                    mCONCEPTO("DIASR").Total = mCONCEPTO("DIASR").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTAusentismos() As DataRow

                    ' The window bounds are the same as in the other absence counts, so a
                    ' tardiness row on the last-movement date itself is included.
                    mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mDTAusentismos = gdtFALTAS.Select(mCriterio)
                    mCant = mDTAusentismos.Length

                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DIASR").Cap1 = mCant
                    mCONCEPTO("DIASR").Total = mCant
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'S' in gdtFALTAS into DIASS, following the same rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de dias suspediods
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIASS").Capturado Then
                    mCONCEPTO("DIASS").Total = mCONCEPTO("DIASS").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTAusentismos() As DataRow

                    ' Only rows with tipo 'S' for this worker inside the inclusive window are
                    ' returned.
                    mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mDTAusentismos = gdtFALTAS.Select(mCriterio)
                    mCant = mDTAusentismos.Length

                    If .ClaveTipoNomina.Trim = "1" And mCant > 6 Then mCant = 6
                    mCONCEPTO("DIASS").Cap1 = mCant
                    mCONCEPTO("DIASS").Total = mCant
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds DAUS as the sum of DIASF, DIASO, DIASP, DIASR and DIASS. It has no captured check of
    ''' its own and performs no table lookup, so it must run after those five methods, or it sums
    ''' stale or default values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Total de dias de ausentismos
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give DAUS 6. Each
                    ' part is capped on its own, so the sum is not capped. After the five methods
                    ' have run, each part's Cap1 equals its Total, so both sums agree.
                    mCONCEPTO("DAUS").Cap1 = mCONCEPTO("DIASF").Cap1 + mCONCEPTO("DIASO").Cap1 + mCONCEPTO("DIASP").Cap1 + mCONCEPTO("DIASR").Cap1 + mCONCEPTO("DIASS").Cap1
                    mCONCEPTO("DAUS").Total = mCONCEPTO("DIASF").Total + mCONCEPTO("DIASO").Total + mCONCEPTO("DIASP").Total + mCONCEPTO("DIASR").Total + mCONCEPTO("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'C' in gdtAUSENTISMOSc into DIASC. It writes only Total and applies no
    ''' cap of 6, so Cap1 keeps its earlier value when the count is computed.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de permisos con Sueldo
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
                mCONCEPTO = mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                Dim mCant As Integer = 0
                If mCONCEPTO("DIASC").Capturado Then
                    mCONCEPTO("DIASC").Total = mCONCEPTO("DIASC").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mDDMovFecha As DateTime
                    Dim mDHMovFecha As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mDDMovFecha = mPER.FechaCorteInicial
                        mDHMovFecha = mPER.FechaCorteFinal
                    Else
                        mDDMovFecha = mPER.FechaInicial
                        mDHMovFecha = mPER.FechaFinal
                    End If
                    If (.FechaUltimoMov >= mDDMovFecha) And (.FechaUltimoMov <= mDHMovFecha) Then
                        mDDMovFecha = .FechaUltimoMov
                    End If

                    Dim mCriterio As String
                    Dim mDTAusentismos() As DataRow

                    mCriterio = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mDDMovFecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mDHMovFecha, "dd/MM/yyyy") & "') and (tipo ='C')"
                    mDTAusentismos = gdtAUSENTISMOSc.Select(mCriterio)
                    mCant = mDTAusentismos.Length
                    ' Only Total receives the computed count.
                    mCONCEPTO("DIASC").Total = mCant
                End If

            End With

        Catch ex As Exception
            ' As in the other methods, the error is only displayed, and DIASC keeps its previous
            ' Total.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function


End Class
