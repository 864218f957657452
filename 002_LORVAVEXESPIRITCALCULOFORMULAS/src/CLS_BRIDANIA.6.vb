' Counts a worker's leave, disability, absence and rest days for one payroll period and stores
' each count in a named entry of the concept collection. Every method except
' c_DPE_DiasPermisoEspecial and c_DAUS_DiasDeAusentismos follows the same path: a value marked as
' captured wins, otherwise the method picks a date range from gPARAMS02 and the period, filters
' one shared global table by worker key, date and type, and counts the matching rows.
' c_DAUS_DiasDeAusentismos does no lookup and only adds up entries that the absence formulas must
' already have filled, so it has to run after them. Every method catches its own errors and shows
' them in a message box instead of passing them on.
Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

#Region "FORMULAS: PRESTACIONES"

    ''' <summary>
    ''' Paternity-leave days: the number of rows in gdtAUSENTISMOSc of type 'PP' for this worker
    ''' within the chosen range. Unlike most methods here, it does not check gPARAMS02.PagoVigencia,
    ''' so the count is always done unless the value was captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                ' A captured value takes priority, and Cap1 is copied to Total unchanged. Nothing
                ' is looked up in that case, so the table cannot override a value entered by hand.
                If mcolCONCEPTOS.Item("DPXP").Capturado = True Then
                    mcolCONCEPTOS.Item("DPXP").Total = mcolCONCEPTOS.Item("DPXP").Cap1
                Else
                    ' TipoCorteAusentismo "A" counts over the period's cut dates. Any other value
                    ' counts over the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFI = oPeriodo.FechaCorteInicial
                        vFF = oPeriodo.FechaCorteFinal
                    Else
                        vFI = oPeriodo.FechaInicial
                        vFF = oPeriodo.FechaFinal
                    End If
                    ' A last movement that falls inside the range moves the start up to it, so
                    ' only days from that date onward are counted. For a range of 1–15 and a last
                    ' movement on the 10th, the range becomes 10–15. A movement on the 20th lies
                    ' outside it and leaves 1–15 as it was.
                    If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                    ' Both dates are written as day/month/year text inside single quotes. The
                    ' worker key is trimmed so that padded keys still match the cve146 values.
                    Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='PP')"

                    ' Each matching row counts as one day. Continuing the 10–15 example, rows
                    ' dated the 10th, 12th and 14th give Cap1 = Total = 3. If no row matches, both
                    ' are set to 0.
                    Dim RowAusentismos As DataRow() = gdtAUSENTISMOSc.Select(f)
                    mDiasTrabajados = RowAusentismos.Length
                    mcolCONCEPTOS.Item("DPXP").Cap1 = mDiasTrabajados
                    mcolCONCEPTOS.Item("DPXP").Total = mDiasTrabajados
                End If
            End With

        Catch ex As Exception
            ' The function never assigns a return value, and errors are reported here rather than
            ' raised. After a failure, the concept keeps whatever it held before the failing step.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness disability days: rows in gdtINCAPACIDADES of tipo 'I' and clasificacion 'E'.
    ''' This is the first of three near-identical methods that differ only in the clasificacion
    ''' letter and the concept they write.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DINCAP").Capturado = True Then
                    mcolCONCEPTOS.Item("DINCAP").Total = mcolCONCEPTOS.Item("DINCAP").Cap1
                Else

                    ' When PagoVigencia is anything other than "NO", no count is made and DINCAP
                    ' is left exactly as it was before the call.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Disability methods take their range switch from TipoCorteIncapacidades,
                        ' while the absence methods use TipoCorteAusentismo. This lets the two
                        ' kinds of record be cut over different dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                        ' The incapacity table is filtered on CLAVE_TRABAJADOR and FECHA, not the
                        ' cve146/fha194 columns used by the absence tables. The dates use the same
                        ' day/month/year text format.
                        Dim f As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(vFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                        Dim RowIncapacidades As DataRow() = gdtINCAPACIDADES.Select(f)
                        mDiasTrabajados = RowIncapacidades.Length
                        mcolCONCEPTOS.Item("DINCAP").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DINCAP").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity disability days work like c_DINCAP_DiasIncapacidadEG, but count clasificacion 'M'
    ''' and write DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIASM").Capturado = True Then
                    mcolCONCEPTOS.Item("DIASM").Total = mcolCONCEPTOS.Item("DIASM").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                        ' The only difference from the general-illness filter is clasificacion
                        ' 'M'.
                        Dim f As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(vFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                        Dim RowIncapacidades As DataRow() = gdtINCAPACIDADES.Select(f)
                        mDiasTrabajados = RowIncapacidades.Length
                        mcolCONCEPTOS.Item("DIASM").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DIASM").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk disability days work like the other two disability methods, but count
    ''' clasificacion 'T' and write DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIAST").Capturado = True Then
                    mcolCONCEPTOS.Item("DIAST").Total = mcolCONCEPTOS.Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                        ' The only difference from the other disability filters is clasificacion
                        ' 'T'.
                        Dim f As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(vFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                        Dim RowIncapacidades As DataRow() = gdtINCAPACIDADES.Select(f)
                        mDiasTrabajados = RowIncapacidades.Length
                        mcolCONCEPTOS.Item("DIAST").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DIAST").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Solidarity-leave days: rows in gdtFALTAS of tipo 'O'. The result, DIASO, is one of the five
    ''' terms that c_DAUS_DiasDeAusentismos adds up, so this method must run before it.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIASO").Capturado = True Then
                    mcolCONCEPTOS.Item("DIASO").Total = mcolCONCEPTOS.Item("DIASO").Cap1
                Else
                    ' As in the disability methods, the count is skipped entirely unless
                    ' PagoVigencia is "NO".
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                        ' gdtFALTAS uses the same cve146/fha194 columns as gdtAUSENTISMOSc. Only
                        ' the tipo letter tells the four absence kinds apart.
                        Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='O')"

                        Dim RowFaltas As DataRow() = gdtFALTAS.Select(f)
                        mDiasTrabajados = RowFaltas.Length
                        mcolCONCEPTOS.Item("DIASO").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DIASO").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-leave days: rows in gdtFALTAS of tipo 'P', stored in DIASP. This feeds the absence
    ''' total in c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIASP").Capturado = True Then
                    mcolCONCEPTOS.Item("DIASP").Total = mcolCONCEPTOS.Item("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov
                        ' The filter is the same as for the other absence kinds except for tipo
                        ' 'P'.
                        Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='P')"

                        Dim RowFaltas As DataRow() = gdtFALTAS.Select(f)
                        mDiasTrabajados = RowFaltas.Length
                        mcolCONCEPTOS.Item("DIASP").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DIASP").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late-arrival days: rows in gdtFALTAS of tipo 'R', stored in DIASR. This is another term of
    ''' the absence total.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIASR").Capturado = True Then
                    mcolCONCEPTOS.Item("DIASR").Total = mcolCONCEPTOS.Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov
                        ' Each late row counts as one day here, however many late rows share the
                        ' same date.
                        Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='R')"

                        Dim RowFaltas As DataRow() = gdtFALTAS.Select(f)
                        mDiasTrabajados = RowFaltas.Length
                        mcolCONCEPTOS.Item("DIASR").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DIASR").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension days: rows in gdtFALTAS of tipo 'S', stored in DIASS. This is the last absence
    ''' kind that c_DAUS_DiasDeAusentismos adds up.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIASS").Capturado = True Then
                    mcolCONCEPTOS.Item("DIASS").Total = mcolCONCEPTOS.Item("DIASS").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                        ' The filter is the same as for the other absence kinds except for tipo
                        ' 'S'.
                        Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='S')"

                        Dim RowFaltas As DataRow() = gdtFALTAS.Select(f)
                        mDiasTrabajados = RowFaltas.Length
                        mcolCONCEPTOS.Item("DIASS").Cap1 = mDiasTrabajados
                        mcolCONCEPTOS.Item("DIASS").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total absence days. This method queries no table and ignores the captured flag; it only adds
    ''' up the Cap1 and Total values of DIASF, DIASO, DIASP, DIASR and DIASS. Those entries must
    ''' already be computed for this worker, or the sum picks up their earlier values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mColCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                ' Like the counting methods, the sum is made only when PagoVigencia is "NO".
                ' Otherwise DAUS is left unchanged.
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFI = oPeriodo.FechaCorteInicial
                        vFF = oPeriodo.FechaCorteFinal
                    Else
                        vFI = oPeriodo.FechaInicial
                        vFF = oPeriodo.FechaFinal
                    End If
                    If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                    With mColCONCEPTOS
                        ' Cap1 and Total are summed separately. For the computed entries in this
                        ' file both equal the row count, but a captured entry may hold a Total
                        ' that differs from its Cap1. For example, DIASO 1, DIASP 2, DIASR 0,
                        ' DIASS 1 and DIASF 3 give DAUS = 7.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + _
                        .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        ' Total is the figure that later calculations use, so it is summed from
                        ' each entry's Total rather than copied from the Cap1 sum.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + _
                     .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    End With

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Special-leave days, taken from the worker's own absence table rather than a global one. Only
    ''' the worker, the period and the concepts are used. There is no captured-value check, no
    ''' cut-date or last-movement adjustment, and Cap1 is not written.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                ' When the worker has no absence table, the count stays 0 and DPE still receives
                ' Total = 0.
                Dim dt As DataTable = .GetAusentismos

                If Not dt Is Nothing Then
                    ' This filter uses #…# date literals in month/day/year form and covers the
                    ' whole FechaInicial–FechaFinal period. The IN list currently holds only 'PE'.
                    Dim FILTRO As String = "(fecha_ausentismo>=#" & Format(oPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND (" & _
                                            "fecha_ausentismo<=#" & Format(oPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                            "(tipo_ausentismo IN ('PE'))"
                    Dim RowAusentismos As DataRow() = dt.Select(FILTRO)
                    mDiasTrabajados = RowAusentismos.Length
                End If
                ' DPE's Total is overwritten on every call, with 0 when no table or no matching
                ' row is found.
                mcolCONCEPTOS.Item("DPE").Total = mDiasTrabajados
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid-leave days: rows in gdtAUSENTISMOSc of tipo 'C'. Unlike the absence methods, it stores
    ''' the count only in Total and leaves Cap1 as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DIASC").Capturado = True Then
                    mcolCONCEPTOS.Item("DIASC").Total = mcolCONCEPTOS.Item("DIASC").Cap1
                Else
                    'Condicional por si existe contrato o se da de bajar en el periodo
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov
                        ' The filter is the same as for paternity leave except for tipo 'C'.
                        Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='C')"

                        Dim RowAusentismos As DataRow() = gdtAUSENTISMOSc.Select(f)
                        mDiasTrabajados = RowAusentismos.Length
                        ' Only Total is updated, so if this concept is not captured, its Cap1
                        ' still holds whatever was in it before.
                        mcolCONCEPTOS.Item("DIASC").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days: rows in gdtAUSENTISMOSc of tipo 'D', with the same flow as
    ''' c_DIASC_DiasPermisoConSueldo, including writing only Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mcolCONCEPTOS = mCONCEPTOS
                Dim oPeriodo = mPERIODO
                Dim mDiasTrabajados As Integer = 0
                Dim vFI As Date
                Dim vFF As Date

                If mcolCONCEPTOS.Item("DDESC").Capturado = True Then
                    mcolCONCEPTOS.Item("DDESC").Total = mcolCONCEPTOS.Item("DDESC").Cap1
                Else
                    'Condicional por si existe contrato o se da de bajar en el periodo
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFI = oPeriodo.FechaCorteInicial
                            vFF = oPeriodo.FechaCorteFinal
                        Else
                            vFI = oPeriodo.FechaInicial
                            vFF = oPeriodo.FechaFinal
                        End If
                        If .FechaUltimoMov >= vFI And .FechaUltimoMov <= vFF Then vFI = .FechaUltimoMov

                        ' The filter is the same as for paid leave except for tipo 'D'.
                        Dim f As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(vFI, "dd/MM/yyyy") & "' and fha194<='" & Format(vFF, "dd/MM/yyyy") & "') and (tipo ='D')"

                        Dim RowAusentismos As DataRow() = gdtAUSENTISMOSc.Select(f)
                        mDiasTrabajados = RowAusentismos.Length
                        ' As with DIASC, Cap1 is not set from the count here.
                        mcolCONCEPTOS.Item("DDESC").Total = mDiasTrabajados
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
#End Region

End Class
