' Computes day-count payroll concepts for one worker in one period by counting rows in shared
' global DataTables and writing the counts into Cap1, Cap2 and Total of entries in the concept
' collection passed in. Most formulas first honour a captured value, then pick a date window from
' the period, choosing cutoff or regular dates by a gPARAMS02 setting. They narrow the window's
' start to the worker's last movement date when that date falls inside it, then filter a table by
' worker key, dates and a type letter. The functions return no value and communicate only through
' the shared collection, so c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina must run after the
' day formulas whose Cap1 and Total they read. Errors are shown in a message box and swallowed,
' leaving any values already written in place.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_HELPERS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Counts work-risk incapacity days for DIAST. Results are written into cCONCEPTOS rather than
    ''' returned, and the method is Overridable so a derived class can replace just this formula.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            ' A captured value wins: Total is copied from Cap1 and no table is queried, so manual
            ' input is never overwritten by the count.
            If cCONCEPTOS.Item("DIAST").Capturado = True Then
                cCONCEPTOS.Item("DIAST").Total = cCONCEPTOS.Item("DIAST").Cap1
                Exit Function
            End If
            ' Only the exact text "NO" triggers the calculation; with any other setting DIAST
            ' keeps whatever Cap1 and Total it already held.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                ' "A" selects the period's cutoff dates; any other value falls back to the regular
                ' start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                ' Both bounds are inclusive. Example: a window of 01/03 to 15/03 with a last
                ' movement on 10/03 becomes 10/03 to 15/03, so days before the movement are not
                ' counted; a movement on 20/02 leaves the window unchanged.
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                ' The worker key is trimmed before being embedded, and the dates go into the
                ' filter expression as dd/MM/yyyy text; rows must also have tipo 'I' and
                ' clasificacion 'T'.
                Dim strSELECT As String = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                Dim drINCAPACIDADES() As System.Data.DataRow = gdtINCAPACIDADES.Select(strSELECT)
                Dim nDIAS As Integer
                ' Los dias de riesgo de trabajo los tomas de la tabla de incapacidades  
                nDIAS = drINCAPACIDADES.Length
                ' Periods whose category begins with "S" are capped at six days, so 8 matching
                ' rows become 6; an empty category never matches and leaves the count as is.
                If Mid(cPERIODO.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                    nDIAS = 6
                End If
                ' Both Cap1 and Total are set, so later formulas that sum either field see the
                ' same figure.
                cCONCEPTOS.Item("DIAST").Cap1 = nDIAS
                cCONCEPTOS.Item("DIAST").Total = nDIAS
            End If
        Catch ex As Exception
            ' The exception is reported and swallowed, so the payroll run continues with whatever
            ' was written before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASO days from gdtFALTAS rows of tipo 'O'. It uses the same captured-value shortcut,
    ''' window narrowing and six-day cap as the incapacity formula, but the window choice is driven
    ''' by TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            If cCONCEPTOS.Item("DIASO").Capturado = True Then
                cCONCEPTOS.Item("DIASO").Total = cCONCEPTOS.Item("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                ' gdtFALTAS uses cve146 for the worker key and fha194 for the date; only the tipo
                ' letter differs between the DIASO, DIASP, DIASR and DIASS queries.
                Dim strSELECT As String = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='O')"
                Dim drFALTAS() As System.Data.DataRow = gdtFALTAS.Select(strSELECT)
                Dim nDIAS As Integer
                ' An empty result yields zero, which is written out and replaces any earlier
                ' value.
                nDIAS = drFALTAS.Length
                If Mid(cPERIODO.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                    nDIAS = 6
                End If
                cCONCEPTOS.Item("DIASO").Cap1 = nDIAS
                cCONCEPTOS.Item("DIASO").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same counting scheme as DIASO to gdtFALTAS rows of tipo 'P' and stores the
    ''' result in DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            If cCONCEPTOS.Item("DIASP").Capturado = True Then
                cCONCEPTOS.Item("DIASP").Total = cCONCEPTOS.Item("DIASP").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                Dim strSELECT As String = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='P')"
                Dim drFALTAS() As System.Data.DataRow = gdtFALTAS.Select(strSELECT)
                Dim nDIAS As Integer
                nDIAS = drFALTAS.Length
                ' The cap follows the category, not the window length, so a fifteen-day window in
                ' an "S" category still yields at most 6.
                If Mid(cPERIODO.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                    nDIAS = 6
                End If
                cCONCEPTOS.Item("DIASP").Cap1 = nDIAS
                cCONCEPTOS.Item("DIASP").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASR from gdtFALTAS rows of tipo 'R'; each row adds one whole unit to the count.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            If cCONCEPTOS.Item("DIASR").Capturado = True Then
                cCONCEPTOS.Item("DIASR").Total = cCONCEPTOS.Item("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                Dim strSELECT As String = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='R')"
                Dim drFALTAS() As System.Data.DataRow = gdtFALTAS.Select(strSELECT)
                Dim nDIAS As Integer
                nDIAS = drFALTAS.Length
                If Mid(cPERIODO.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                    nDIAS = 6
                End If
                ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos, which sums Cap1 and
                ' Total separately, pick up this count in both fields.
                cCONCEPTOS.Item("DIASR").Cap1 = nDIAS
                cCONCEPTOS.Item("DIASR").Total = nDIAS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASS from gdtFALTAS rows of tipo 'S' under the same window and cap rules.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            ' As in the other formulas, Capturado is checked before PagoVigencia, so a captured
            ' value applies even when PagoVigencia is not "NO".
            If cCONCEPTOS.Item("DIASS").Capturado = True Then
                cCONCEPTOS.Item("DIASS").Total = cCONCEPTOS.Item("DIASS").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                Dim strSELECT As String = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='S')"
                Dim drFALTAS() As System.Data.DataRow = gdtFALTAS.Select(strSELECT)
                Dim nDIAS As Integer
                nDIAS = drFALTAS.Length
                If Mid(cPERIODO.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                    nDIAS = 6
                End If
                cCONCEPTOS.Item("DIASS").Cap1 = nDIAS
                cCONCEPTOS.Item("DIASS").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Aggregates seven absence concepts into DAUS. It queries no table and has no Capturado check,
    ''' so DIASF, DIASO, DIASP, DIASR, DIASS, DIASJ and DIASU must already hold their values when it
    ''' runs.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            ' With any PagoVigencia other than "NO", DAUS keeps its previous values.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately. Example: Totals of DIASF 1, DIASO 0, DIASP
                ' 2, DIASR 1, DIASS 0, DIASJ 0 and DIASU 1 give a DAUS.Total of 5.
                ' c_DNOM_DiasDeNomina repeats this sum after resyncing Cap1 from Total.
                cCONCEPTOS.Item("DAUS").Cap1 = cCONCEPTOS.Item("DIASF").Cap1 + cCONCEPTOS.Item("DIASO").Cap1 + cCONCEPTOS.Item("DIASP").Cap1 + cCONCEPTOS.Item("DIASR").Cap1 + cCONCEPTOS.Item("DIASS").Cap1 + cCONCEPTOS.Item("DIASJ").Cap1 + cCONCEPTOS.Item("DIASU").Cap1
                cCONCEPTOS.Item("DAUS").Total = cCONCEPTOS.Item("DIASF").Total + cCONCEPTOS.Item("DIASO").Total + cCONCEPTOS.Item("DIASP").Total + cCONCEPTOS.Item("DIASR").Total + cCONCEPTOS.Item("DIASS").Total + cCONCEPTOS.Item("DIASJ").Total + cCONCEPTOS.Item("DIASU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paid-permission days for DIASC from gdtAUSENTISMOSc rows of tipo 'C'. Unlike the
    ''' gdtFALTAS formulas, it applies no six-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            If cCONCEPTOS.Item("DIASC").Capturado = True Then
                cCONCEPTOS.Item("DIASC").Total = cCONCEPTOS.Item("DIASC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                Dim strSELECT As String = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='C')"
                Dim drAUSENTISMOSc() As System.Data.DataRow = gdtAUSENTISMOSc.Select(strSELECT)
                Dim nDIAS As Integer
                nDIAS = drAUSENTISMOSc.Length
                ' Only Total is written and Cap1 keeps its previous value; c_DNOM_DiasDeNomina
                ' reads DIASC.Total.
                cCONCEPTOS.Item("DIASC").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DDESC from gdtAUSENTISMOSc rows of tipo 'D', with no cap, and writes only Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            If cCONCEPTOS.Item("DDESC").Capturado = True Then
                cCONCEPTOS.Item("DDESC").Total = cCONCEPTOS.Item("DDESC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                ' This query uses the same cve146 and fha194 columns as the other ausentismo
                ' queries, and the worker-movement narrowing applies here too.
                Dim strSELECT As String = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='D')"
                Dim drAUSENTISMOSc() As System.Data.DataRow = gdtAUSENTISMOSc.Select(strSELECT)
                Dim nDIAS As Integer
                nDIAS = drAUSENTISMOSc.Length
                cCONCEPTOS.Item("DDESC").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASX from the worker's gdtDESCANSOSANTI rows that have CLAVE_AUSENTISMO 'X'.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            If cCONCEPTOS.Item("DIASX").Capturado = True Then
                cCONCEPTOS.Item("DIASX").Total = cCONCEPTOS.Item("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtFECHAINICIO As DateTime
                Dim dtFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtFECHAINICIO = cPERIODO.FechaCorteInicial
                    dtFECHAFIN = cPERIODO.FechaCorteFinal
                Else
                    dtFECHAINICIO = cPERIODO.FechaInicial
                    dtFECHAFIN = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                    dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
                End If
                ' The filter has no date condition, so every matching row for the worker is
                ' counted regardless of the period.
                Dim strSELECT As String = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
                Dim drDESCANSOSANTI() As System.Data.DataRow = gdtDESCANSOSANTI.Select(strSELECT)
                Dim nDIAS As Integer
                nDIAS = drDESCANSOSANTI.Length
                ' Only Total is set, and no cap is applied.
                cCONCEPTOS.Item("DIASX").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days for DVAC in two parts: rows inside the period window and rows from
    ''' gdtVACACIONESANTI. Unlike the absence formulas, it runs whatever value PagoVigencia holds.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasT As Integer = 0
            Dim nDiasV As Integer = 0
            If cCONCEPTOS.Item("DVAC").Capturado = True Then
                cCONCEPTOS.Item("DVAC").Total = cCONCEPTOS.Item("DVAC").Cap1
                Exit Function
            End If

            Dim dtFECHAINICIO As DateTime
            Dim dtFECHAFIN As DateTime
            ' The vacation window uses TipoCorteVacaciones, the same choice c_DNOM_DiasDeNomina
            ' makes for its own vacation query.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                dtFECHAINICIO = cPERIODO.FechaCorteInicial
                dtFECHAFIN = cPERIODO.FechaCorteFinal
            Else
                dtFECHAINICIO = cPERIODO.FechaInicial
                dtFECHAFIN = cPERIODO.FechaFinal
            End If
            If cTRABAJADOR.FechaUltimoMov >= dtFECHAINICIO And cTRABAJADOR.FechaUltimoMov <= dtFECHAFIN Then
                dtFECHAINICIO = cTRABAJADOR.FechaUltimoMov
            End If
            Dim strSELECT As String = "(CLAVE_TRABAJADOR = '" & cTRABAJADOR.Clave.Trim & "') and (fecha >= '" _
            & Format(dtFECHAINICIO, "dd/MM/yyyy") & "' and fecha <='" & Format(dtFECHAFIN, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

            ' Rows must fall inside the window and carry CLAVE_AUSENTISMO 'V'.
            Dim drVACACIONES() As System.Data.DataRow = gdtVACACIONES.Select(strSELECT)
            nDiasT = drVACACIONES.Length
            'VACACIONES DE AÑOS ANTERIORES
            Dim strSELECTv As String = "(CLAVE_TRABAJADOR = '" & cTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
            ' This filter has no date condition, so all 'V' rows for the worker in
            ' gdtVACACIONESANTI are counted.
            Dim drVACACIONESANTI() As System.Data.DataRow = gdtVACACIONESANTI.Select(strSELECTv)
            nDiasV = drVACACIONESANTI.Length

            ' The two counts are kept apart: Cap1 holds the in-window days, Cap2 the others, and
            ' Total their sum. For example, 3 in-window rows and 2 earlier rows give Cap1 3, Cap2
            ' 2 and Total 5. c_DNOM_DiasDeNomina subtracts only Cap1.
            cCONCEPTOS.Item("DVAC").Cap1 = nDiasT
            cCONCEPTOS.Item("DVAC").Cap2 = nDiasV
            cCONCEPTOS.Item("DVAC").Total = nDiasT + nDiasV
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes payable days for DNOM from worked days, the vacation and permission concepts and
    ''' the SEPD adjustment, then resyncs the absence concepts and DAUS. It reads DVAC, DIASC,
    ''' DIASZ, SEPD and DVIG, so those formulas must run first. Unlike the other formulas here, it
    ''' is not Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The variable is declared outside the Try so the Catch handler can include the worker key
        ' in its message.
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            cTRABAJADOR = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dDiasPagoVac As Double = 0
            Dim dDiasDescuentos As Double = 0
            Dim nDiasTrabajados As Double = 0

            Dim dtFechaInicio As DateTime
            Dim dtFechaFin As DateTime
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                dtFechaInicio = cPERIODO.FechaCorteInicial
                dtFechaFin = cPERIODO.FechaCorteFinal
            Else
                dtFechaInicio = cPERIODO.FechaInicial
                dtFechaFin = cPERIODO.FechaFinal
            End If
            If cTRABAJADOR.FechaUltimoMov >= dtFechaInicio And cTRABAJADOR.FechaUltimoMov <= dtFechaFin Then
                dtFechaInicio = cTRABAJADOR.FechaUltimoMov
            End If
            Dim strSELECT As String = "(CLAVE_TRABAJADOR = '" & cTRABAJADOR.Clave.Trim & "') and (fecha >= '" _
            & Format(dtFechaInicio, "dd/MM/yyyy") & "' and fecha <='" & Format(dtFechaFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

            ' In-window vacation rows are counted from gdtVACACIONESPERANT. nDiasV is subtracted
            ' from DNOM in both computed branches but is ignored when DNOM is captured.
            Dim drVACACIONESPERANT() As System.Data.DataRow = gdtVACACIONESPERANT.Select(strSELECT)
            Dim nDiasV As Integer = 0
            nDiasV = drVACACIONESPERANT.Length

            ' A captured DNOM is copied into both DNOM.Total and DVIG.Total, bypassing all
            ' computation and the zero floor.
            If cCONCEPTOS.Item("DNOM").Capturado = True Then
                cCONCEPTOS.Item("DNOM").Total = cCONCEPTOS.Item("DNOM").Cap1
                cCONCEPTOS.Item("DVIG").Total = cCONCEPTOS.Item("DNOM").Cap1
            Else

                ' With PagoVigencia "SI", dDiasPagoVac and dDiasDescuentos still hold zero. For
                ' example, DiasTrabajados 15, DVAC.Cap1 3, SEPD 1 and nDiasV 2 give 15 - 3 + 1 - 2
                ' = 11.
                If gPARAMS02.PagoVigencia = "SI" Then
                    cCONCEPTOS.Item("DNOM").Total = cTRABAJADOR.DiasTrabajados - cCONCEPTOS.Item("DVAC").Cap1
                    nDiasTrabajados = cCONCEPTOS.Item("DNOM").Total
                    cCONCEPTOS.Item("DNOM").Total = nDiasTrabajados - (dDiasPagoVac + dDiasDescuentos) + cCONCEPTOS.Item("SEPD").Total
                    cCONCEPTOS.Item("DNOM").Total -= nDiasV

                Else
                    ' Any value other than "SI" reaches this branch. In an "S" category with DVIG
                    ' above 6, the base is fixed at 6 plus SEPD; otherwise it is the worker's
                    ' DiasTrabajados plus SEPD.
                    If Mid(cPERIODO.Categoria, 1, 1) = "S" And cCONCEPTOS.Item("DVIG").Total > 6 Then
                        nDiasTrabajados = 6 + cCONCEPTOS.Item("SEPD").Total
                    Else
                        nDiasTrabajados = cTRABAJADOR.DiasTrabajados + cCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Days paid through vacation, paid permission and DIASZ are removed from the
                    ' base. For example, DiasTrabajados 15 in a non-"S" category, SEPD 0,
                    ' DVAC.Cap1 3, DIASC 1 and DIASZ 0 give a DNOM of 11 before nDiasV is
                    ' subtracted.
                    dDiasPagoVac = cCONCEPTOS.Item("DVAC").Cap1 + cCONCEPTOS.Item("DIASC").Total + cCONCEPTOS.Item("DIASZ").Total
                    dDiasDescuentos = cCONCEPTOS.Item("DIASF").Total + cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total + cCONCEPTOS.Item("DIASO").Total + cCONCEPTOS.Item("DIASP").Total + cCONCEPTOS.Item("DIASR").Total + cCONCEPTOS.Item("DIASS").Total + cCONCEPTOS.Item("DIASU").Total
                    cCONCEPTOS.Item("DNOM").Total = nDiasTrabajados - dDiasPagoVac
                    ' The six-day cap and the zero floor are applied before the DVIG override and
                    ' the nDiasV subtraction, so the final check below is still needed.
                    If Mid(cPERIODO.Categoria, 1, 1) = "S" And cCONCEPTOS.Item("DNOM").Total > 6 Then
                        cCONCEPTOS.Item("DNOM").Total = 6
                    End If
                    If cCONCEPTOS.Item("DNOM").Total < 0 Then
                        cCONCEPTOS.Item("DNOM").Total = 0
                    End If
                    ' Cap1 of each absence concept is overwritten with its Total, so after this
                    ' call any value captured in Cap1 matches the computed total.
                    cCONCEPTOS.Item("DIASF").Cap1 = cCONCEPTOS.Item("DIASF").Total
                    cCONCEPTOS.Item("DINCAP").Cap1 = cCONCEPTOS.Item("DINCAP").Total
                    cCONCEPTOS.Item("DIASM").Cap1 = cCONCEPTOS.Item("DIASM").Total
                    cCONCEPTOS.Item("DIAST").Cap1 = cCONCEPTOS.Item("DIAST").Total
                    cCONCEPTOS.Item("DIASO").Cap1 = cCONCEPTOS.Item("DIASO").Total
                    cCONCEPTOS.Item("DIASP").Cap1 = cCONCEPTOS.Item("DIASP").Total
                    cCONCEPTOS.Item("DIASR").Cap1 = cCONCEPTOS.Item("DIASR").Total
                    cCONCEPTOS.Item("DIASS").Cap1 = cCONCEPTOS.Item("DIASS").Total
                    cCONCEPTOS.Item("DIASU").Cap1 = cCONCEPTOS.Item("DIASU").Total
                    cCONCEPTOS.Item("DIASZ").Cap1 = cCONCEPTOS.Item("DIASZ").Total
                    ' DAUS is recomputed exactly as c_DAUS_DiasDeAusentismos does it, now that
                    ' Cap1 and Total agree; DIASJ is included although it is not resynced above.
                    cCONCEPTOS.Item("DAUS").Cap1 = cCONCEPTOS.Item("DIASF").Cap1 + cCONCEPTOS.Item("DIASO").Cap1 + cCONCEPTOS.Item("DIASP").Cap1 + cCONCEPTOS.Item("DIASR").Cap1 + cCONCEPTOS.Item("DIASS").Cap1 + cCONCEPTOS.Item("DIASJ").Cap1 + cCONCEPTOS.Item("DIASU").Cap1
                    cCONCEPTOS.Item("DAUS").Total = cCONCEPTOS.Item("DIASF").Total + cCONCEPTOS.Item("DIASO").Total + cCONCEPTOS.Item("DIASP").Total + cCONCEPTOS.Item("DIASR").Total + cCONCEPTOS.Item("DIASS").Total + cCONCEPTOS.Item("DIASJ").Total + cCONCEPTOS.Item("DIASU").Total
                    ' In this branch PagoVigencia is only known not to be "SI". The override
                    ' applies only for exactly "NO" with a captured DVIG, and it replaces the
                    ' capped, floored DNOM with DVIG.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If cCONCEPTOS.Item("DVIG").Capturado = True Then
                            cCONCEPTOS.Item("DNOM").Total = cCONCEPTOS.Item("DVIG").Total
                        End If
                    End If
                    ' Example: an "S" category with DVIG 7, SEPD 1, DVAC.Cap1 2, DIASC 0 and DIASZ
                    ' 0 gives 7 - 2 = 5; with nDiasV 1, this line leaves 4.
                    cCONCEPTOS.Item("DNOM").Total -= nDiasV
                End If
                ' This is the final floor for both computed branches: a result of 1 with nDiasV 3
                ' becomes 0 rather than -2.
                If cCONCEPTOS.Item("DNOM").Total < 0 Then
                    cCONCEPTOS.Item("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The worker key identifies which worker failed; DNOM and the resynced concepts may be
            ' left partly updated.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
