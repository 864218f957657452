' Computes the day-count concepts of a payroll run for one worker and period, writing each result
' into the shared concepts collection instead of returning it, so every function returns Nothing.
' The per-type counters (DIASO, DIASP, DIASR, DIASS, DIASC, DDESC, DIASX, DVAC) count rows of
' global absence and vacation tables whose date falls inside the period window, while a concept
' marked Capturado keeps its captured Cap1 instead. Aggregators then read those Totals: DAUS sums
' the absences, DVIG and DNOM derive days in force and days paid, and the 49 formula uses DNOM to
' limit EX49. The counters must therefore run before DAUS, DVIG and DNOM, and DNOM before 49, for
' the sums to see current values. Settings in gPARAMS02 choose the cut-off windows and whether
' absences are counted at all.
Partial Public Class CLS_CRYSTAL_CIS_506 : Implements I_FORMULARIO
#Region "DIAS DE NOMINA"
    ''' <summary>
    ''' Counts rows of gdtFALTAS with tipo 'O' for this worker inside the absence window and stores
    ''' the count in DIASO, capped at 6 when ClaveTipoNomina is "1". The count is kept only in the
    ''' DIASO concept; the function itself returns Nothing.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            ' A captured concept wins: its Total is copied from the captured Cap1 and the table is
            ' never queried, so a manual entry overrides the count.
            If pCONCEPTOS("DIASO").Capturado = True Then
                pCONCEPTOS("DIASO").Total = pCONCEPTOS("DIASO").Cap1
                Return Nothing
            End If
            ' When PagoVigencia is anything other than "NO", neither Cap1 nor Total is touched, so
            ' DIASO keeps whatever values it already held.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                ' falls back to the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                ' If the worker's last movement date lies inside the window, counting starts from
                ' that date. For example, with a window from the 1st to the 15th and a last
                ' movement on the 10th, only rows dated the 10th to the 15th count.
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                ' The filter matches the trimmed worker key in cve146, fha194 between both window
                ' ends inclusive with the dates written as dd/MM/yyyy text, and the absence type
                ' letter.
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='O')"
                gRowAusentismo = gdtFALTAS.Select(mWHERE)
                ' Each matching row adds one day, so two rows on the same date add two.
                mCantidad = gRowAusentismo.Length
                ' With ClaveTipoNomina "1" the count is capped at 6: 8 matching rows give 6, while
                ' 5 stay 5. Other payroll types keep the full count.
                If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mCantidad > 6 Then
                    mCantidad = 6
                End If
                ' Both Cap1 and Total are set, so code that sums Cap1, such as
                ' c_DAUS_DiasDeAusentismos, sees the computed count as well as captured ones.
                pCONCEPTOS("DIASO").Cap1 = mCantidad
                pCONCEPTOS("DIASO").Total = mCantidad
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed; the concept keeps whatever
            ' values were set before the failure and the caller gets no signal.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIASO_DiasPermisoSolidario, counting gdtFALTAS rows of type 'P' into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DIASP").Capturado = True Then
                pCONCEPTOS("DIASP").Total = pCONCEPTOS("DIASP").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                ' As in the other counters, a last movement inside the window moves the start of
                ' counting to that date.
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                ' Only the type letter 'P' differs from the other gdtFALTAS counters; each filter
                ' is built separately, so changing one does not change the others.
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='P')"
                gRowAusentismo = gdtFALTAS.Select(mWHERE)
                mCantidad = gRowAusentismo.Length
                ' The same cap of 6 applies when ClaveTipoNomina is "1".
                If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mCantidad > 6 Then
                    mCantidad = 6
                End If
                pCONCEPTOS("DIASP").Cap1 = mCantidad
                pCONCEPTOS("DIASP").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIASO_DiasPermisoSolidario, counting gdtFALTAS rows of type 'R' into DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DIASR").Capturado = True Then
                pCONCEPTOS("DIASR").Total = pCONCEPTOS("DIASR").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='R')"
                gRowAusentismo = gdtFALTAS.Select(mWHERE)
                ' Each late-arrival row counts as one day toward DIASR.
                mCantidad = gRowAusentismo.Length
                If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mCantidad > 6 Then
                    mCantidad = 6
                End If
                pCONCEPTOS("DIASR").Cap1 = mCantidad
                pCONCEPTOS("DIASR").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIASO_DiasPermisoSolidario, counting gdtFALTAS rows of type 'S' into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DIASS").Capturado = True Then
                pCONCEPTOS("DIASS").Total = pCONCEPTOS("DIASS").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='S')"
                gRowAusentismo = gdtFALTAS.Select(mWHERE)
                mCantidad = gRowAusentismo.Length
                ' A ClaveTipoNomina of "1" caps the suspension count at 6, as in the other
                ' gdtFALTAS counters.
                If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mCantidad > 6 Then
                    mCantidad = 6
                End If
                pCONCEPTOS("DIASS").Cap1 = mCantidad
                pCONCEPTOS("DIASS").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Cap1 values and, separately, the Totals of DIASF, DIASO, DIASP, DIASR and DIASS
    ''' into DAUS, so those concepts must be computed first. It has no Capturado check, so a
    ''' captured DAUS is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                  pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                ' Example: DIASF 1, DIASO 2, DIASS 1 and the rest 0 give a DAUS Cap1 of 4, and the
                ' Totals are added the same way.
                pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DIASF").Cap1 +
                                                pCONCEPTOS("DIASO").Cap1 +
                                                pCONCEPTOS("DIASP").Cap1 +
                                                pCONCEPTOS("DIASR").Cap1 +
                                                pCONCEPTOS("DIASS").Cap1
                pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total +
                                                pCONCEPTOS("DIASO").Total +
                                                pCONCEPTOS("DIASP").Total +
                                                pCONCEPTOS("DIASR").Total +
                                                pCONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc, a different table from the gdtFALTAS counters, and
    ''' applies no cap by payroll type.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DIASC").Capturado = True Then
                pCONCEPTOS("DIASC").Total = pCONCEPTOS("DIASC").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='C')"
                gRowAusentismo = gdtAUSENTISMOSc.Select(mWHERE)
                mCantidad = gRowAusentismo.Length
                ' Only Total is set; Cap1 stays as it was, so sums over Cap1 do not see this
                ' count.
                pCONCEPTOS("DIASC").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc into DDESC.Total, with the same capture check,
    ''' window and last-movement rule as the other counters.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso _
       (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DDESC").Capturado = True Then
                pCONCEPTOS("DDESC").Total = pCONCEPTOS("DDESC").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='D')"
                gRowAusentismo = gdtAUSENTISMOSc.Select(mWHERE)
                mCantidad = gRowAusentismo.Length
                ' No other method here reads DDESC, so this count does not enter DVIG or DNOM.
                pCONCEPTOS("DDESC").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc into DIASX.Total, with the same capture check,
    ''' window and last-movement rule as the other counters.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones _
       (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DIASX").Capturado = True Then
                pCONCEPTOS("DIASX").Total = pCONCEPTOS("DIASX").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWHERE As String = Nothing
                Dim gRowAusentismo() As DataRow
                Dim dtC As DateTime
                Dim dtF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtC = pPERIODO.FechaCorteInicial
                    dtF = pPERIODO.FechaCorteFinal
                Else
                    dtC = pPERIODO.FechaInicial
                    dtF = pPERIODO.FechaFinal
                End If
                If pTRABAJADOR.FechaUltimoMov >= dtC And
                pTRABAJADOR.FechaUltimoMov <= dtF Then
                    dtC = pTRABAJADOR.FechaUltimoMov
                End If
                mWHERE = _
                "(cve146='" & pTRABAJADOR.Clave.Trim() & "') and (fha194>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and fha194<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (tipo ='X')"
                gRowAusentismo = gdtAUSENTISMOSc.Select(mWHERE)
                mCantidad = gRowAusentismo.Length
                pCONCEPTOS("DIASX").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows for the worker in gdtVACACIONES into DVAC.Total. Unlike the absence
    ''' counters it runs whatever PagoVigencia is, and it picks its window with TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones _
      (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim pPERIODO As CLS_PERIODO = mPERIODO
        Dim mCantidad As Integer = 0
        Try
            If pCONCEPTOS("DVAC").Capturado = True Then
                pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
                Return Nothing
            End If
            Dim mWHERE As String = Nothing
            Dim gRowAusentismo() As DataRow
            Dim dtC As DateTime
            Dim dtF As DateTime
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                dtC = pPERIODO.FechaCorteInicial
                dtF = pPERIODO.FechaCorteFinal
            Else
                dtC = pPERIODO.FechaInicial
                dtF = pPERIODO.FechaFinal
            End If
            If pTRABAJADOR.FechaUltimoMov >= dtC And
               pTRABAJADOR.FechaUltimoMov <= dtF Then
                dtC = pTRABAJADOR.FechaUltimoMov
            End If
            ' This table uses CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO instead of cve146,
            ' fha194 and tipo, and only rows with CLAVE_AUSENTISMO 'V' count.
            mWHERE = _
                "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & CStr(Format(dtC, "dd/MM/yyyy")) & "' and FECHA<='" &
                         CStr(Format(dtF, "dd/MM/yyyy")) & "') and (CLAVE_AUSENTISMO ='V')"
            gRowAusentismo = gdtVACACIONES.Select(mWHERE)
            mCantidad = gRowAusentismo.Length
            ' DVAC.Total can also be written by c_DIAS_DiasVacaciones; whichever writes later
            ' decides the value that c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina read.
            pCONCEPTOS("DVAC").Total = mCantidad
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out days paid (DNOM) from a captured DNOM, from a captured DVIG, or from days worked
    ''' minus vacation, paid leave and absences, then clamps the result at 0. It must run after the
    ''' counters, DVAC and DVIG.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASC As Double = 0
        Dim DIASAUS As Double = 0
        Dim DVIG As Double = 0

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG.Total with the same Cap1, so days in force
            ' follow the manual entry.
            If pCONCEPTOS("DNOM").Capturado = True Then
                pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Cap1
                pCONCEPTOS("DVIG").Total = pCONCEPTOS("DNOM").Cap1
            Else
                ' With DVIG captured, DNOM copies DVIG.Total, which holds the captured value only
                ' if c_DVIG_DiasTrabajados has already run.
                If pCONCEPTOS("DVIG").Capturado = True Then
                    pCONCEPTOS("DNOM").Total = pCONCEPTOS("DVIG").Total
                Else
                    ' When PagoVigencia is "SI", DIASC and DIASAUS are still 0 at this point, so
                    ' the result is DiasTrabajados minus DVAC plus SEPD. For example 15 - 2 + 0
                    ' gives 13, with no absences subtracted.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        pCONCEPTOS("DNOM").Total = pTRABAJADOR.DiasTrabajados - pCONCEPTOS("DVAC").Total
                        DVIG = pCONCEPTOS("DNOM").Total
                        pCONCEPTOS("DNOM").Total = DVIG - (DIASC + DIASAUS) + pCONCEPTOS("SEPD").Total
                    Else
                        ' Otherwise DVIG starts as days worked plus SEPD, and DIASC groups
                        ' vacation and paid-leave days.
                        DVIG = pTRABAJADOR.DiasTrabajados + pCONCEPTOS("SEPD").Total
                        DIASC = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total
                        DIASAUS = pCONCEPTOS("DIASF").Total +
                                            pCONCEPTOS("DINCAP").Total +
                                            pCONCEPTOS("DIASM").Total +
                                            pCONCEPTOS("DIAST").Total +
                                            pCONCEPTOS("DIASO").Total +
                                            pCONCEPTOS("DIASP").Total +
                                            pCONCEPTOS("DIASR").Total +
                                            pCONCEPTOS("DIASS").Total
                        ' Vacation and paid leave come off first, and the result is floored at 0
                        ' before the absences are subtracted.
                        pCONCEPTOS("DNOM").Total = DVIG - DIASC
                        If pCONCEPTOS("DNOM").Total < 0 Then
                            pCONCEPTOS("DNOM").Total = 0
                        End If
                        ' Each absence concept's Cap1 is overwritten with its Total, so captured
                        ' and computed values agree from here on. DAUS is then rebuilt over eight
                        ' concepts, including DINCAP, DIASM and DIAST, which
                        ' c_DAUS_DiasDeAusentismos leaves out.
                        pCONCEPTOS("DIASF").Cap1 = pCONCEPTOS("DIASF").Total
                        pCONCEPTOS("DINCAP").Cap1 = pCONCEPTOS("DINCAP").Total
                        pCONCEPTOS("DIASM").Cap1 = pCONCEPTOS("DIASM").Total
                        pCONCEPTOS("DIAST").Cap1 = pCONCEPTOS("DIAST").Total
                        pCONCEPTOS("DIASO").Cap1 = pCONCEPTOS("DIASO").Total
                        pCONCEPTOS("DIASP").Cap1 = pCONCEPTOS("DIASP").Total
                        pCONCEPTOS("DIASR").Cap1 = pCONCEPTOS("DIASR").Total
                        pCONCEPTOS("DIASS").Cap1 = pCONCEPTOS("DIASS").Total

                        pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DINCAP").Cap1 +
                                                        pCONCEPTOS("DIASM").Cap1 +
                                                        pCONCEPTOS("DIAST").Cap1 +
                                                        pCONCEPTOS("DIASF").Cap1 +
                                                        pCONCEPTOS("DIASO").Cap1 +
                                                        pCONCEPTOS("DIASP").Cap1 +
                                                        pCONCEPTOS("DIASR").Cap1 +
                                                        pCONCEPTOS("DIASS").Cap1
                        pCONCEPTOS("DAUS").Total = pCONCEPTOS("DINCAP").Total +
                                                        pCONCEPTOS("DIASM").Total +
                                                        pCONCEPTOS("DIAST").Total +
                                                        pCONCEPTOS("DIASF").Total +
                                                        pCONCEPTOS("DIASO").Total +
                                                        pCONCEPTOS("DIASP").Total +
                                                        pCONCEPTOS("DIASR").Total +
                                                        pCONCEPTOS("DIASS").Total
                        pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total +
                                                        pCONCEPTOS("DINCAP").Total +
                                                        pCONCEPTOS("DIASM").Total +
                                                        pCONCEPTOS("DIAST").Total +
                                                        pCONCEPTOS("DIASO").Total +
                                                        pCONCEPTOS("DIASP").Total +
                                                        pCONCEPTOS("DIASR").Total +
                                                        pCONCEPTOS("DIASS").Total
                        ' Example: 15 days worked, SEPD 0, DVAC 2, DIASC 1, DIASF 1, DINCAP 2 and
                        ' the rest 0 give 15 - 3 = 12, then DAUS 3, then DNOM 9.
                        pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Total - pCONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' This clamp follows every branch, so a captured DNOM or DVIG below 0 also ends as 0.
            If pCONCEPTOS("DNOM").Total < 0 Then
                pCONCEPTOS("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The message includes the worker key, so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & pTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the perception concepts listed in ConceptosPrevisionSocial into concept 49, then sets
    ''' EX49 to the lesser of that amount and a daily value times the paid days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_ _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Paid days are DNOM plus DPEND, so DNOM must already be computed; the sum is stored
            ' as an Integer.
            Dim DIAS As Integer = pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total
            ' AplicaUma "SI" on concept 49 selects the UMA daily value; any other value uses
            ' SalarioMinimoDf.
            Dim uma = CDbl(IIf(pCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim Total As Double = 0
            Total = uma * DIAS
            ' The limit drops its fraction: a daily value of 100.5 over 15 days gives 1507.5, kept
            ' as 1507.
            Total = Decimal.Truncate(CDec(Total))
            Dim Concepto As CLS_CONCEPTO
            Dim Clave As String

            ' Adds the Totals of perception concepts (TipoConcepto "P") whose key appears in
            ' ConceptosPrevisionSocial. The key and the list are wrapped in commas, so a key
            ' matches only as a whole entry. For example, "A1,B2" matches B2 but not 2.
            For Each Concepto In mCONCEPTOS
                Clave = "," & Concepto.Clave.Trim + ","
                ' InStr returns a match position, and And turns the Boolean True into -1, so a
                ' match at any position stays nonzero while a miss or a non-"P" concept gives 0.
                ' Spaces are removed from the list first, so "A1, B2" still matches B2.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", Clave) And Concepto.TipoConcepto.Trim = "P" Then
                    ' Totals are added onto whatever 49 already holds, so running this twice in
                    ' one calculation adds them again.
                    pCONCEPTOS("49").Total += Concepto.Total
                End If
            Next
            ' EX49 takes the amount of 49, up to the daily value times the days paid.
            pCONCEPTOS("EX49").Total = Math.Min(CDbl(pCONCEPTOS("49").Total), Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC from the worker's DiasVacaciones. A captured DVAC with a nonzero Cap1 replaces
    ''' Total, a captured zero leaves Total as it was, and Exit Try skips the rest in both cases.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mCantidad As Integer
        Dim DVAC As Integer = 0

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            If pCONCEPTOS("DVAC").Capturado = True Then
                If pCONCEPTOS("DVAC").Cap1 <> 0 Then
                    pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
                End If
                Exit Try
            End If
            mCantidad = pTRABAJADOR.DiasVacaciones
            ' Zero or negative values leave DVAC.Total unchanged, so a count made earlier by
            ' c_DVAC_DiasDeVacaciones is kept.
            If mCantidad > 0 Then
                pCONCEPTOS("DVAC").Total = mCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives days in force (DVIG) as days worked minus vacation, paid leave and DPXP days,
    ''' clamped at 0. A captured DVIG takes its Cap1 instead, and Exit Try skips the calculation.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados _
         (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASC As Double = 0
        Dim DIASAUS As Double = 0

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            If pCONCEPTOS("DVIG").Capturado = True Then
                pCONCEPTOS("DVIG").Total = pCONCEPTOS("DVIG").Cap1
                Exit Try
            End If
            ' Example: 15 days worked with DVAC 3, and DIASC and DPXP both 0, gives a DVIG of 12.
            DIASC = pCONCEPTOS("DVAC").Total +
                            pCONCEPTOS("DIASC").Total +
                            pCONCEPTOS("DPXP").Total

            DIASAUS = pCONCEPTOS("DIASF").Total +
                               pCONCEPTOS("DIASO").Total +
                               pCONCEPTOS("DIASP").Total +
                               pCONCEPTOS("DIASR").Total +
                               pCONCEPTOS("DIASS").Total

            pCONCEPTOS("DVIG").Total = pTRABAJADOR.DiasTrabajados - DIASC
            ' Only with PagoVigencia "NO" and a period Categoria starting with "Q": when absences
            ' exceed days worked, DVIG falls back to the full days worked and ignores vacation and
            ' leave. For example, 16 absence days against 15 days worked give 15.
            If gPARAMS02.PagoVigencia = "NO" Then
                If Mid(pPERIODO.Categoria, 1, 1) = "Q" And
                   DIASAUS > pTRABAJADOR.DiasTrabajados Then
                    pCONCEPTOS("DVIG").Total = pTRABAJADOR.DiasTrabajados
                End If
            End If
            ' The clamp keeps DVIG from going negative: 10 days worked with DIASC 12 gives 0, not
            ' -2.
            If pCONCEPTOS("DVIG").Total < 0 Then
                pCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            ' The worker key in the message identifies which worker failed; the error is otherwise
            ' swallowed.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & pTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
