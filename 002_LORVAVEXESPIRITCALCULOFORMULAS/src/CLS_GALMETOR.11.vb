' Computes day-count payroll concepts for one worker and one period: paternity leave, three kinds
' of incapacity, several kinds of absence, paid leave and rest days, plus a total of absences.
' Each function takes the worker, the period and the concept collection, and writes its result
' into the Cap1 and/or Total of one concept key instead of returning a value. When a concept is
' not marked as captured, its count comes from a filtered Select on a shared DataTable, with one
' row per day. The rows must fall inside a date window that a global parameter chooses and that
' the worker's last movement date can narrow. c_DAUS_DiasDeAusentismos only adds up other
' concepts, so it must run after DIASF, DIASO, DIASP, DIASR and DIASS are filled. Errors are shown
' in a message box and are not rethrown.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.CONSTANTES_NOM
Imports LORVAVEX.ESPIRIT.CONSTANTES_SAH
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_CALENDARIO
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS

Imports System.Windows.Forms

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DPXP to the number of rows in gdtAUSENTISMOSc with tipo 'PP' for this worker inside the
    ''' period window. Unlike the other counters here, it doesn't check PagoVigencia and applies no
    ''' six-day clamp, so it computes whenever the concept is not captured. The function value is
    ''' never assigned, so callers receive Nothing; the result lives only in the concept.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0


            ' A captured value wins: Total simply mirrors Cap1 and no table is read.
            If pCONCEPTOS.Item("DPXP").Capturado = True Then
                pCONCEPTOS.Item("DPXP").Total = pCONCEPTOS.Item("DPXP").Cap1
            Else

                Dim dFecha1, dFecha2 As Date
                ' TipoCorteAusentismo 'A' selects the period's cut-off dates as the window; any
                ' other value, including an empty one, uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dFecha1 = pPERIODO.FechaCorteInicial
                    dFecha2 = pPERIODO.FechaCorteFinal
                Else
                    dFecha1 = pPERIODO.FechaInicial
                    dFecha2 = pPERIODO.FechaFinal
                End If


                'verificar si el employee fue contratado en medio de un periodo
                If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                    ' Only the start of the window moves. With a window from day 1 to day 15 and a
                    ' last movement on day 10, rows from days 1–9 are ignored and rows from days
                    ' 10–15 count. A movement date before or after the window leaves the window
                    ' unchanged.
                    dFecha1 = pTRABAJADOR.FechaUltimoMov
                End If

                Dim rows() As System.Data.DataRow
                ' Both bounds are inclusive and go into the filter as dd/MM/yyyy text, and the
                ' worker key is trimmed before it is quoted. Each matching row counts as one day,
                ' so two rows for the same date count twice.
                rows = gdtAUSENTISMOSc.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                   & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='PP')")

                diasMes = rows.Length

                ' Zero matching rows gives 0, which still overwrites any earlier Cap1 and Total.
                pCONCEPTOS.Item("DPXP").Cap1 = diasMes
                pCONCEPTOS.Item("DPXP").Total = diasMes
            End If

        Catch ex As Exception
            ' Any exception, such as a filter expression that can't be parsed, is reported with
            ' the function name and then swallowed. Fields written before the failure keep their
            ' new values; the rest keep their old contents.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts incapacity rows of clasificacion 'E' in gdtINCAPACIDADES into DINCAP. The flow
    ''' matches c_DPXP_DiasPermisoPaternidad, with four differences: the table and its column names,
    ''' the window switch (TipoCorteIncapacidades), a six-day clamp, and no computation at all
    ''' unless PagoVigencia is 'NO'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0


            If pCONCEPTOS.Item("DINCAP").Capturado = True Then
                pCONCEPTOS.Item("DINCAP").Total = pCONCEPTOS.Item("DINCAP").Cap1
            Else

                ' With any other PagoVigencia value and no capture, neither Cap1 nor Total is
                ' touched, so the concept keeps whatever it held before this call.
                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    ' Incapacities have their own cut-off switch, so they can use cut-off dates
                    ' while absences use period dates, or the reverse.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If


                    Dim rows() As System.Data.DataRow

                    ' This table uses CLAVE_TRABAJADOR and FECHA rather than cve146 and fha194.
                    ' Tipo 'I' together with a clasificacion letter splits the rows among DINCAP,
                    ' DIASM and DIAST.
                    rows = gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFecha1, "dd/MM/yyyy") _
                     & "' and FECHA<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')")

                    diasMes = rows.Length

                    ' For payroll type key '1' the count is clamped to 6: 8 rows become 6, and 4
                    ' rows stay 4. Other payroll types are not clamped.
                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    ' Cap1 is written as well as Total, so any later reader of Cap1 sees the
                    ' computed count.
                    pCONCEPTOS.Item("DINCAP").Cap1 = diasMes
                    pCONCEPTOS.Item("DINCAP").Total = diasMes

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as c_DINCAP_DiasIncapacidadEG, but filters clasificacion 'M' and
    ''' writes DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0


            If pCONCEPTOS.Item("DIASM").Capturado = True Then
                pCONCEPTOS.Item("DIASM").Total = pCONCEPTOS.Item("DIASM").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If


                    Dim rows() As System.Data.DataRow

                    rows = gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFecha1, "dd/MM/yyyy") _
                     & "' and FECHA<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')")

                    diasMes = rows.Length

                    ' The clamp runs after counting, so Cap1 and Total both hold the clamped
                    ' value; 9 rows store 6 in both.
                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    pCONCEPTOS.Item("DIASM").Cap1 = diasMes
                    pCONCEPTOS.Item("DIASM").Total = diasMes

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as the two functions above, but filters clasificacion 'T' and writes
    ''' DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0


            If pCONCEPTOS.Item("DIAST").Capturado = True Then
                pCONCEPTOS.Item("DIAST").Total = pCONCEPTOS.Item("DIAST").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If


                    Dim rows() As System.Data.DataRow

                    rows = gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFecha1, "dd/MM/yyyy") _
                     & "' and FECHA<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')")

                    diasMes = rows.Length

                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    pCONCEPTOS.Item("DIAST").Cap1 = diasMes
                    pCONCEPTOS.Item("DIAST").Total = diasMes

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS into DIASO. The window comes from TipoCorteAusentismo
    ''' and can be narrowed by the last movement date. The count is clamped to 6 for payroll type
    ''' '1', and nothing is computed unless PagoVigencia is 'NO'. DIASO is one of the five concepts
    ''' that c_DAUS_DiasDeAusentismos adds up.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0


            If pCONCEPTOS.Item("DIASO").Capturado = True Then
                pCONCEPTOS.Item("DIASO").Total = pCONCEPTOS.Item("DIASO").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If

                    Dim rows() As System.Data.DataRow
                    ' gdtFALTAS uses the same cve146 and fha194 columns as gdtAUSENTISMOSc; only
                    ' the tipo letter differs among DIASO, DIASP, DIASR and DIASS.
                    rows = gdtFALTAS.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                       & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='O')")

                    diasMes = rows.Length

                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    pCONCEPTOS.Item("DIASO").Cap1 = diasMes
                    pCONCEPTOS.Item("DIASO").Total = diasMes
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Follows the same steps as c_DIASO_DiasPermisoSolidario, with tipo 'P' written into DIASP,
    ''' which c_DAUS_DiasDeAusentismos also adds up.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0

            If pCONCEPTOS.Item("DIASP").Capturado = True Then
                pCONCEPTOS.Item("DIASP").Total = pCONCEPTOS.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If

                    Dim rows() As System.Data.DataRow
                    rows = gdtFALTAS.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                       & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='P')")

                    diasMes = rows.Length

                    ' The clamp applies only when the trimmed payroll type key is exactly '1'.
                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    pCONCEPTOS.Item("DIASP").Cap1 = diasMes
                    pCONCEPTOS.Item("DIASP").Total = diasMes

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as c_DIASO_DiasPermisoSolidario, with tipo 'R' written into DIASR.
    ''' Each record counts as one, so the result is the number of tipo 'R' rows in the window,
    ''' clamped in the same way.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0

            If pCONCEPTOS.Item("DIASR").Capturado = True Then
                pCONCEPTOS.Item("DIASR").Total = pCONCEPTOS.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If

                    Dim rows() As System.Data.DataRow
                    rows = gdtFALTAS.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                       & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='R')")

                    diasMes = rows.Length

                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    pCONCEPTOS.Item("DIASR").Cap1 = diasMes
                    pCONCEPTOS.Item("DIASR").Total = diasMes
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as c_DIASO_DiasPermisoSolidario, with tipo 'S' written into DIASS,
    ''' the last of the five concepts that feed DAUS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0

            If pCONCEPTOS.Item("DIASS").Capturado = True Then
                pCONCEPTOS.Item("DIASS").Total = pCONCEPTOS.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If


                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If


                    Dim rows() As System.Data.DataRow
                    rows = gdtFALTAS.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                       & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='S')")

                    diasMes = rows.Length

                    If (pTRABAJADOR.ClaveTipoNomina.Trim = "1") And (diasMes > 6) Then
                        diasMes = 6
                    End If

                    ' Cap1 receives the count here as well, because c_DAUS_DiasDeAusentismos sums
                    ' the Cap1 fields as well as the Total fields.
                    pCONCEPTOS.Item("DIASS").Cap1 = diasMes
                    pCONCEPTOS.Item("DIASS").Total = diasMes

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, separately for Cap1 and for Total. It
    ''' reads no table and has no Capturado branch, so a captured DAUS is overwritten. It must run
    ''' after those five concepts are computed, or it sums whatever they held before. Example:
    ''' Totals of 1, 0, 2, 0 and 3 give a DAUS Total of 6.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0

            ' When PagoVigencia is not 'NO', DAUS is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                Dim dFecha1, dFecha2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dFecha1 = pPERIODO.FechaCorteInicial
                    dFecha2 = pPERIODO.FechaCorteFinal
                Else
                    dFecha1 = pPERIODO.FechaInicial
                    dFecha2 = pPERIODO.FechaFinal
                End If


                'verificar si el emploi fue contratado en medio de un periodo
                If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                    dFecha1 = pTRABAJADOR.FechaUltimoMov
                End If


                ' Cap1 and Total are summed independently, so if a source concept's Cap1 differs
                ' from its Total, the two DAUS fields differ too.
                pCONCEPTOS.Item("DAUS").Cap1 = pCONCEPTOS.Item("DIASF").Cap1 + pCONCEPTOS.Item("DIASO").Cap1 + _
                    pCONCEPTOS.Item("DIASP").Cap1 + pCONCEPTOS.Item("DIASR").Cap1 + pCONCEPTOS.Item("DIASS").Cap1

                pCONCEPTOS.Item("DAUS").Total = pCONCEPTOS.Item("DIASF").Total + pCONCEPTOS.Item("DIASO").Total + _
                pCONCEPTOS.Item("DIASP").Total + pCONCEPTOS.Item("DIASR").Total + pCONCEPTOS.Item("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc into DIASC. Unlike the absence counters, there is no
    ''' six-day clamp and only Total is set. Computation still requires PagoVigencia 'NO' and uses
    ''' the absence cut-off switch.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0

            If pCONCEPTOS.Item("DIASC").Capturado = True Then
                pCONCEPTOS.Item("DIASC").Total = pCONCEPTOS.Item("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If

                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If

                    Dim rows() As System.Data.DataRow
                    rows = gdtAUSENTISMOSc.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                       & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='C')")

                    diasMes = rows.Length

                    ' Cap1 is not updated here, so after a computed run Cap1 and Total can hold
                    ' different values.
                    pCONCEPTOS.Item("DIASC").Total = diasMes
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'D' rows in gdtAUSENTISMOSc into DDESC, with the same rules as
    ''' c_DIASC_DiasPermisoConSueldo: no clamp, only Total set, and nothing done unless PagoVigencia
    ''' is 'NO'.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            Dim diasMes As Integer
            diasMes = 0

            If pCONCEPTOS.Item("DDESC").Capturado = True Then
                pCONCEPTOS.Item("DDESC").Total = pCONCEPTOS.Item("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then   'This DOESN'T MEAN NO PAGO FECHA
                    Dim dFecha1, dFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFecha1 = pPERIODO.FechaCorteInicial
                        dFecha2 = pPERIODO.FechaCorteFinal
                    Else
                        dFecha1 = pPERIODO.FechaInicial
                        dFecha2 = pPERIODO.FechaFinal
                    End If


                    'verificar si el emploi fue contratado en medio de un periodo
                    If pTRABAJADOR.FechaUltimoMov >= dFecha1 And pTRABAJADOR.FechaUltimoMov <= dFecha2 Then
                        dFecha1 = pTRABAJADOR.FechaUltimoMov
                    End If


                    Dim rows() As System.Data.DataRow
                    rows = gdtAUSENTISMOSc.Select("(cve146='" & pTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFecha1, "dd/MM/yyyy") _
                       & "' and fha194<='" & Format(dFecha2, "dd/MM/yyyy") & "') and (tipo ='D')")

                    diasMes = rows.Length

                    ' As with DIASC, only Total changes, and a count of 0 still replaces the
                    ' previous Total.
                    pCONCEPTOS.Item("DDESC").Total = diasMes
                End If
            End If

        Catch ex As Exception
            ' The error is reported and swallowed, so the caller continues with DDESC in whatever
            ' state it reached.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function


End Class
