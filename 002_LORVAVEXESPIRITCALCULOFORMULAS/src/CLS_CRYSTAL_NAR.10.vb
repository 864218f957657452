' Computes day-count payroll concepts for one worker and one period by filtering global DataTables
' of absence, incapacity, vacation and other records, then writing the counts into the Cap1 and
' Total of named entries in the concept collection. Each counting function first honours a
' captured value. Otherwise it picks a date window from either the cut-off or the period dates,
' moves the window start to the worker's last movement date when that date falls inside, and
' counts the matching rows. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina then combine those
' totals, so they must run after the counters they read. Any exception is shown in a message box
' and swallowed.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FISCALES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MINETRA.CLS_VARIOS

Imports LORVAVEX.ESPIRIT.EXTERNAS

Partial Public Class CLS_CRYSTAL_NAR : Implements I_FORMULARIO

#Region "FUNCIONES Y SUBS PARA CALCULOS"

#Region "Funciones"

#Region "FUNCION c_DIAST_DiasIncapacidadRT"
    ''' <summary>
    ''' Counts the worker's incapacity rows with tipo 'I' and clasificacion 'T' inside the window
    ''' and stores the count in both Cap1 and Total of DIAST. Nothing is returned: the result lives
    ''' only in the collection, where the absence and payroll-day totals later read it.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtINCAPACIDADES As DataRow()
            Dim sINCAPACIDADES As String
            Dim FechaInicio, FechaFinal As Date
            Dim DiasInc As Integer

            With mCONCEPTOS

                DiasInc = 0

                ' A captured DIAST wins: its Cap1 becomes Total and no table is read, so a
                ' manually entered value is never replaced by the count.
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                    Exit Function
                End If

                ' When PagoVigencia holds anything other than "NO", DIAST is left untouched and
                ' keeps whatever Cap1 and Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then


                    ' The window is chosen by TipoCorteIncapacidades, a different setting from the
                    ' one the absence counters use, so incapacities can follow cut-off dates while
                    ' absences follow period dates, or the reverse.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    ' Moves the window start to the last movement date when it lies inside the
                    ' window. For example, with a window from day 1 to day 15 and a movement on
                    ' day 10, only rows from day 10 to day 15 count. A movement outside the window
                    ' leaves the start unchanged.
                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Both bounds are inclusive, and the dates go into the filter text formatted
                    ' as dd/MM/yyyy. The worker key is trimmed before being quoted.
                    sINCAPACIDADES = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                    "(FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                    "(tipo ='I') and (clasificacion = 'T')"

                    dtINCAPACIDADES = gdtINCAPACIDADES.Select(sINCAPACIDADES)
                    ' Each matching row adds one day, so two rows on the same date count as two
                    ' days.
                    DiasInc = dtINCAPACIDADES.Length

                    ' Only for payroll type "1" is the count capped at 6. For example, 8 matching
                    ' rows give 6 for type "1", while any other type keeps 8.
                    If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (DiasInc > 6) Then DiasInc = 6

                    .Item("DIAST").Cap1 = DiasInc
                    .Item("DIAST").Total = DiasInc

                End If
            End With
        Catch ex As Exception
            ' A failure such as a missing concept key or a bad filter is only shown to the user.
            ' The caller carries on with whatever values were written before the error.
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
#End Region


#Region "FUNCION c_DIASO_DiasPermisoSolidario"
    ''' <summary>
    ''' Counts gdtFALTAS rows for the worker with tipo 'O', matched on cve146 and dated by fha194,
    ''' and stores the count in both Cap1 and Total of DIASO. The window comes from
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtFALTAS As DataRow()
            Dim sFALTAS As String
            Dim FechaInicio, FechaFinal As Date
            Dim DiasPS As Integer

            With mCONCEPTOS

                DiasPS = 0

                ' A captured DIASO skips the table entirely; its Cap1 is copied into Total.
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' "A" selects the period's cut-off dates; any other value uses the period's
                    ' own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    sFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                    dtFALTAS = gdtFALTAS.Select(sFALTAS)
                    ' The day count equals the number of rows returned by the filter, with no
                    ' check for repeated dates.
                    DiasPS = dtFALTAS.Length
                    ' The cap of 6 applies only to payroll type "1"; with 7 rows, type "1" stores
                    ' 6.
                    If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (DiasPS > 6) Then DiasPS = 6
                    .Item("DIASO").Cap1 = DiasPS
                    .Item("DIASO").Total = DiasPS
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

#End Region

#Region "FUNCION c_DIASP_DiasPermisoSinSueldo"
    ''' <summary>
    ''' Follows the same flow as the DIASO count over gdtFALTAS, differing only in tipo 'P' and in
    ''' writing to DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtFALTAS As DataRow()
            Dim sFALTAS As String
            Dim FechaInicio, FechaFinal As Date
            Dim DiasPS As Integer

            With mCONCEPTOS

                DiasPS = 0

                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then


                    ' Shares TipoCorteAusentismo with the other gdtFALTAS counters, so all of them
                    ' use the same window for a given worker and period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter keeps only this worker's rows whose fha194 lies inclusively
                    ' between the two dates and whose tipo is 'P'.
                    sFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    dtFALTAS = gdtFALTAS.Select(sFALTAS)
                    DiasPS = dtFALTAS.Length

                    ' For example, 3 rows stay 3 whatever the payroll type, because the cap only
                    ' bites above 6.
                    If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (DiasPS > 6) Then DiasPS = 6

                    .Item("DIASP").Cap1 = DiasPS
                    .Item("DIASP").Total = DiasPS
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function
#End Region

#Region "FUNCION c_DIASR_DiasRetardo"
    ''' <summary>
    ''' Follows the same gdtFALTAS flow as the other absence counters, selecting tipo 'R' and
    ''' writing the count to DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtFALTAS As DataRow()
            Dim sFALTAS As String
            Dim FechaInicio, FechaFinal As Date
            Dim DiasPS As Integer

            With mCONCEPTOS

                DiasPS = 0

                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    ' The trimmed start can only move later, never earlier, so the window only
                    ' ever shrinks.
                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    sFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    dtFALTAS = gdtFALTAS.Select(sFALTAS)
                    DiasPS = dtFALTAS.Length
                    ' Both Cap1 and Total receive the capped value, so the capped count is what
                    ' the payroll-day sum later subtracts.
                    If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (DiasPS > 6) Then DiasPS = 6
                    .Item("DIASR").Cap1 = DiasPS
                    .Item("DIASR").Total = DiasPS
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION c_DIASS_DiasSuspendido"
    ''' <summary>
    ''' Follows the same gdtFALTAS flow, selecting tipo 'S' and writing the count to DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtFALTAS As DataRow()
            Dim sFALTAS As String
            Dim FechaInicio, FechaFinal As Date
            Dim DiasPS As Integer

            With mCONCEPTOS

                DiasPS = 0
                ' Captured DIASS: Cap1 is copied into Total and the function ends before any
                ' filtering.
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    sFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    dtFALTAS = gdtFALTAS.Select(sFALTAS)
                    DiasPS = dtFALTAS.Length
                    ' For example, 9 rows give 6 under payroll type "1" and 9 under any other
                    ' type.
                    If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (DiasPS > 6) Then DiasPS = 6
                    .Item("DIASS").Cap1 = DiasPS
                    .Item("DIASS").Total = DiasPS
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

#End Region

#Region "FUNCION c_DAUS_DiasDeAusentismos"
    ''' <summary>
    ''' Adds up five already computed absence concepts into DAUS. There is no Capturado check, so
    ''' DAUS is recomputed each time PagoVigencia is "NO". It must run after the functions that fill
    ''' DIASO, DIASP, DIASR and DIASS, and after DIASF has been set; otherwise it sums stale values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dtVariable As DataRow()
                Dim sVariable As String

                Dim FechaInicio, FechaFinal As Date
                Dim DiasPS As Integer

                DiasPS = 0

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Cap1 and Total are summed separately so each keeps its own meaning. For
                    ' example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give DAUS 4. Unlike
                    ' the payroll-day calculation, this sum leaves out DINCAP, DIASM and DIAST.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION c_DIASC_DiasPermisoConSueldo"
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows for the worker with tipo 'C' and writes the count only to
    ''' DIASC's Total. Cap1 is not updated, and no cap of 6 is applied.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DtAusentismos As DataRow()
            Dim sVariable As String
            Dim FechaInicio, FechaFinal As Date
            Dim Dias As Integer

            With mCONCEPTOS
                Dias = 0
                ' A captured DIASC copies Cap1 into Total, the only case in which Cap1 drives the
                ' value.
                If .Item("DIASC").Capturado Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                    Exit Function
                End If


                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Uses the same cve146 and fha194 columns as the gdtFALTAS counters but
                    ' queries gdtAUSENTISMOSc instead.
                    sVariable = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    DtAusentismos = gdtAUSENTISMOSc.Select(sVariable)
                    Dias = DtAusentismos.Length
                    ' For example, 4 rows set Total to 4 for any payroll type.
                    .Item("DIASC").Total = Dias
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION c_DDESC_DiasDeDescanso"
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'D' and writes the count to DDESC's Total. Like DIASC,
    ''' it has no cap and does not write Cap1.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DtAusentismos As DataRow()
            Dim sVariable As String
            Dim FechaInicio, FechaFinal As Date
            Dim Dias As Integer

            With mCONCEPTOS
                Dias = 0
                If .Item("DDESC").Capturado Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' The window follows TipoCorteAusentismo, the same setting as the gdtFALTAS
                    ' absence counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If
                    sVariable = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    DtAusentismos = gdtAUSENTISMOSc.Select(sVariable)
                    Dias = DtAusentismos.Length
                    ' Only Total changes here; a Cap1 left over from earlier keeps its value.
                    .Item("DDESC").Total = Dias
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION c_DIASX_DiasDescansoXVacaciones"
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'X' and writes the count to DIASX's Total, following
    ''' the same pattern as DIASC and DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DtAusentismos As DataRow()
            Dim sVariable As String
            Dim FechaInicio, FechaFinal As Date
            Dim Dias As Integer

            With mCONCEPTOS
                Dias = 0
                If .Item("DIASX").Capturado Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter differs from the DDESC one only in the tipo letter.
                    sVariable = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    DtAusentismos = gdtAUSENTISMOSc.Select(sVariable)
                    Dias = DtAusentismos.Length
                    .Item("DIASX").Total = Dias
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION c_DVAC_DiasDeVacaciones"
    ''' <summary>
    ''' Counts the worker's gdtVACACIONES rows whose CLAVE_AUSENTISMO is 'V' and writes the count to
    ''' DVAC's Total. It is not gated by PagoVigencia, so it runs in both payment modes. The
    ''' payroll-day calculation subtracts this result.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ASIS() As DataRow
            Dim sVariable As String
            Dim FechaInicio, FechaFinal As Date
            Dim DiasVac As Integer
            With mCONCEPTOS
                DiasVac = 0
                If .Item("DVAC").Capturado Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                    Exit Function
                End If

                ' The window uses TipoCorteVacaciones, a setting of its own, independent of both
                ' the incapacity and absence settings.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicio = mPERIODO.FechaCorteInicial
                    FechaFinal = mPERIODO.FechaCorteFinal
                Else
                    FechaInicio = mPERIODO.FechaInicial
                    FechaFinal = mPERIODO.FechaFinal
                End If

                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                End If
                ' Uses the CLAVE_TRABAJADOR and FECHA columns of the vacation table rather than
                ' cve146 and fha194.
                sVariable = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                ASIS = gdtVACACIONES.Select(sVariable)
                ' DiasVac starts at 0, so adding the row count gives exactly that count. Vacation
                ' days are never capped at 6.
                DiasVac += ASIS.Length
                .Item("DVAC").Total = DiasVac


            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Computes DNOM with a three-way precedence: a captured DNOM, then a captured DVIG, then a
    ''' calculation. In the "NO" mode it also synchronises the absence concepts and rebuilds DAUS.
    ''' Unlike the counters, this function is not Overridable. It reads DVAC, DIASC, SEPD and every
    ''' absence concept, so it must run after all of them.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TotDVAC As Double = 0
        Dim TotDAUS As Double = 0
        Dim DiasNomCalc As Double = 0

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            mCONC = mCONCEPTOS
            With mCONC
                ' A captured DNOM also sets DVIG's Total, so both concepts agree.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                ' With only DVIG captured, DNOM takes DVIG's Total as it already stands, not its
                ' Cap1.
                ElseIf .Item("DVIG").Capturado Then
                    .Item("DNOM").Total = .Item("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In "SI" mode, DNOM starts from the worked days minus the vacation days.
                        .Item("DNOM").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                        DiasNomCalc = .Item("DNOM").Total
                        ' TotDVAC and TotDAUS are still 0 in this branch, so the result is worked
                        ' days minus DVAC plus SEPD. For example, 15 - 3 + 1 = 13.
                        .Item("DNOM").Total = DiasNomCalc - (TotDVAC + TotDAUS) + .Item("SEPD").Total
                    Else
                        ' In "NO" mode, SEPD is added to the worked days before anything is
                        ' subtracted.
                        DiasNomCalc = mTRAB.DiasTrabajados + .Item("SEPD").Total
                        ' Days of tipo 'C' are subtracted together with vacation days in the first
                        ' step.
                        TotDVAC = .Item("DVAC").Total + .Item("DIASC").Total
                        ' TotDAUS is built here, but the later subtraction uses DAUS's Total
                        ' instead.
                        TotDAUS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DNOM").Total = DiasNomCalc - TotDVAC
                        ' This intermediate result is clamped at 0 before the absences are taken
                        ' off.
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                        ' Copying each Total into Cap1 makes Cap1 match the value actually
                        ' subtracted, including counters such as DIASC's that only write Total.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total

                        ' Rebuilds DAUS from eight concepts, replacing the five-term sum written
                        ' by c_DAUS_DiasDeAusentismos.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        ' For example, with 15 worked days, SEPD 0, DVAC 2 and DIASC 1, DNOM is
                        ' 12. With DIASF 1 and DIAST 2 and the other absences at 0, DAUS is 3 and
                        ' DNOM becomes 9.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                    End If
                End If

                ' Final clamp for every branch. For example, 12 payable days minus 14 absence days
                ' would give -2, which is stored as 0.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

            End With
        Catch ex As Exception
            ' The message includes the trimmed worker key, so the user can tell which worker's
            ' calculation failed.
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
