' Fills day-count payroll concepts for one worker and period by counting matching rows in
' DataTables and writing the count into the concept collection. Most methods follow one path. A
' manually captured concept just copies Cap1 into Total. Otherwise, when gPARAMS02.PagoVigencia is
' "NO", the method picks a date window, moves its start to the worker's last movement date when
' that date falls inside it, and counts rows for the worker, the window and a type code.
' c_DAUS_DiasDeAusentismos only sums five other concepts, so those must already be computed in the
' same run. No method returns a value, and each one shows any exception in a message box instead
' of raising it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_NOMINA_BASE : Implements I_FORMULARIO
    'DINCAP DIAS DE INCAPACIDAD DE ENFERMEDAD GENERAL  
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            ' A manually captured concept wins. Total mirrors the typed Cap1 and nothing is
            ' counted, whatever PagoVigencia holds.
            If C("DINCAP").Capturado Then
                C("DINCAP").Total = C("DINCAP").Cap1
                Return Nothing
            End If
            ' For any other PagoVigencia value neither Cap1 nor Total is written, so both keep
            ' whatever they held before this call.
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date
                Dim drs() As DataRow
                Dim sFiltro As String

                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                ' The test is inclusive at both ends. For example, with a window of 01/03 to 15/03
                ' and a last movement on 10/03, only 10/03 to 15/03 is counted. A movement date
                ' outside the window leaves the window unchanged.
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If

                ' Matches the worker's trimmed key, FECHA inside the window at both ends, tipo 'I'
                ' and clasificacion 'E'. Both dates are written as quoted dd/MM/yyyy strings, and
                ' each matching row adds one day.
                sFiltro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                drs = gdtINCAPACIDADES.Select(sFiltro)
                DIAS = drs.Length
                ' Only payroll type "1" is capped. For example, eight matching rows become 6,
                ' while other payroll types keep the full count.
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If
                ' Cap1 and Total are both written, so a later sum over either field sees the same
                ' counted value.
                C("DINCAP").Cap1 = DIAS
                C("DINCAP").Total = DIAS
            End If
        Catch ex As Exception
            ' The exception is swallowed after the message, so the run goes on and this concept
            ' keeps whatever values were set before the failure.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture check, window choice, last-movement adjustment and six-day cap as
    ''' c_DINCAP_DiasIncapacidadEG, but counts incapacity rows classified 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASM").Capturado Then
                C("DIASM").Total = C("DIASM").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date
                Dim drs() As DataRow
                Dim sFiltro As String

                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If

                ' Same filter as the 'E' case except clasificacion = 'M'. A row cannot match both
                ' classifications, so the two counts never share a row.
                sFiltro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                drs = gdtINCAPACIDADES.Select(sFiltro)
                DIAS = drs.Length
                ' Payroll type "1" limits the count to 6 days per call, whatever the number of
                ' matching rows.
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If
                C("DIASM").Cap1 = DIAS
                C("DIASM").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same incapacity flow as the two methods above, but counts rows with clasificacion 'T' and
    ''' writes them into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIAST").Capturado Then
                C("DIAST").Total = C("DIAST").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date
                Dim drs() As DataRow
                Dim sFiltro As String

                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If

                ' Counts tipo 'I' rows of class 'T' for this worker inside the window. If no row
                ' matches, the count is 0 and Cap1 and Total are set to 0.
                sFiltro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                drs = gdtINCAPACIDADES.Select(sFiltro)
                DIAS = drs.Length
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If
                C("DIAST").Cap1 = DIAS
                C("DIAST").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of gdtFALTAS with tipo 'O' in place of the incapacity table. Its window comes
    ''' from TipoCorteAusentismo, so the two settings can give incapacity and absence methods
    ''' different windows.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASO").Capturado Then
                C("DIASO").Total = C("DIASO").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                ' Same inclusive last-movement adjustment. A worker whose last movement falls
                ' inside the window is counted only from that date onward.
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' gdtFALTAS uses the columns cve146 for the worker key and fha194 for the date.
                ' The dates are again quoted dd/MM/yyyy strings.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                drs = gdtFALTAS.Select(sFiltro)
                DIAS = drs.Length
                ' The six-day cap for payroll type "1" applies here too. For example, seven 'O'
                ' rows give Cap1 = Total = 6.
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If

                C("DIASO").Cap1 = DIAS
                C("DIASO").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence flow as c_DIASO_DiasPermisoSolidario over gdtFALTAS, but counts tipo 'P' rows
    ''' into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASP").Capturado Then
                C("DIASP").Total = C("DIASP").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' Only the tipo letter differs from the 'O' filter, so one gdtFALTAS row feeds at
                ' most one of DIASO, DIASP, DIASR and DIASS.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                drs = gdtFALTAS.Select(sFiltro)
                DIAS = drs.Length
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If

                ' Both fields hold the count, and c_DAUS_DiasDeAusentismos later adds this
                ' concept's Cap1 and Total into DAUS.
                C("DIASP").Cap1 = DIAS
                C("DIASP").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence flow over gdtFALTAS, counting tipo 'R' rows into DIASR, with the payroll type
    ''' "1" cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASR").Capturado Then
                C("DIASR").Total = C("DIASR").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' Rows for other workers, other tipo letters or dates outside the adjusted window
                ' are all excluded from the count.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                drs = gdtFALTAS.Select(sFiltro)
                DIAS = drs.Length
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If

                ' When the calculation runs, Cap1 and Total both hold the count. When the concept
                ' is captured, they match because Total was copied from Cap1 above.
                C("DIASR").Cap1 = DIAS
                C("DIASR").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Last of the gdtFALTAS counters. It counts tipo 'S' rows into DIASS and is subject to the
    ''' same capture check and cap.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASS").Capturado Then
                C("DIASS").Total = C("DIASS").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' Filter for tipo 'S'. An empty result gives 0 days rather than an error.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                drs = gdtFALTAS.Select(sFiltro)
                DIAS = drs.Length
                If (T.ClaveTipoNomina.Trim = "1") And (DIAS > 6) Then
                    DIAS = 6
                End If

                ' These values are among the five that c_DAUS_DiasDeAusentismos sums, so this
                ' method must run before it.
                C("DIASS").Cap1 = DIAS
                C("DIASS").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function
    'DAUS
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            ' Unlike the other methods, this one has no Capturado check, so DAUS is recomputed on
            ' every call when PagoVigencia is "NO", even after a manual entry.
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If


                ' Sums the Cap1 fields of DIASF, DIASO, DIASP, DIASR and DIASS. For example, 2 + 1
                ' + 0 + 3 + 0 gives 6. Each source must be computed first, otherwise its older
                ' values are added.
                C("DAUS").Cap1 = C("DIASF").Cap1 + C("DIASO").Cap1 + C("DIASP").Cap1 + C("DIASR").Cap1 + C("DIASS").Cap1
                ' Total is summed from the Totals on its own, so a source whose Total differs from
                ' its Cap1 makes DAUS.Cap1 and DAUS.Total differ as well.
                C("DAUS").Total = C("DIASF").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function
    'PE
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim P As CLS_PERIODO = mPERIODO
        Dim DIAS As Integer = 0
        Dim dtAus As DataTable = Nothing

        Try
            ' The captured value still takes priority, the same as in the methods above.
            If C("DPE").Capturado Then
                C("DPE").Total = C("DPE").Cap1
                Return Nothing
            End If
            'Llenado de el arreglo
            dtAus = T.GetAusentismos
            ' If GetAusentismos gives Nothing, DIAS stays 0 and DPE.Total is set to 0.
            If (dtAus IsNot Nothing) Then
                Dim drs() As DataRow
                Dim sFiltro As String
                ' Uses #MM/dd/yyyy# date literals, which DataTable.Select reads as dates. The
                ' window is always the period's own start and end, with no cut-off choice and no
                ' last-movement adjustment.
                sFiltro = "(fecha_ausentismo>=#" & Format(P.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(P.FechaFinal, "MM/dd/yyyy") & "#) " & _
                          "AND (tipo_ausentismo IN ('PE'))"
                drs = dtAus.Select(sFiltro)
                DIAS = drs.Length
            End If
            ' Only Total is written, and there is no six-day cap. Cap1 keeps whatever it held
            ' before.
            C("DPE").Total = DIAS
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
    'DIASC
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASC").Capturado Then
                C("DIASC").Total = C("DIASC").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' gdtAUSENTISMOSc is filtered on the same cve146 and fha194 columns as gdtFALTAS.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                drs = gdtAUSENTISMOSc.Select(sFiltro)
                DIAS = drs.Length
                ' Only Total receives the count, so Cap1 keeps its previous value when the concept
                ' is calculated rather than captured.
                C("DIASC").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function
    'DDESC
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DDESC").Capturado Then
                C("DDESC").Total = C("DDESC").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' Counts every tipo 'D' row of the worker inside the adjusted window. For example,
                ' three matching rows set Total to 3.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                drs = gdtAUSENTISMOSc.Select(sFiltro)
                DIAS = drs.Length
                ' Total only, with no cap. Cap1 is left as it was unless the concept was captured.
                C("DDESC").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    'DIASX
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If C("DIASX").Capturado Then
                C("DIASX").Total = C("DIASX").Cap1
                Return Nothing
            End If
            If (gPARAMS02.PagoVigencia = "NO") Then
                Dim FECHA_FINAL As Date
                Dim FECHA_INICIAL As Date

                'SP-27701-2015
                'obtener la fecha final si no existe buscarla
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = P.FechaCorteInicial
                    FECHA_FINAL = P.FechaCorteFinal
                Else
                    FECHA_INICIAL = P.FechaInicial
                    FECHA_FINAL = P.FechaFinal
                End If
                If (T.FechaUltimoMov >= FECHA_INICIAL) And (T.FechaUltimoMov <= FECHA_FINAL) Then
                    FECHA_INICIAL = T.FechaUltimoMov
                End If
                Dim drs() As DataRow

                Dim sFiltro As String
                ' Only the tipo letter separates this filter from the 'C' and 'D' ones, so each
                ' row lands in at most one of the three concepts.
                sFiltro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                drs = gdtAUSENTISMOSc.Select(sFiltro)
                DIAS = drs.Length
                ' Total gets the uncapped count. Any failure before this line is only shown in the
                ' message box, and Total keeps its earlier value.
                C("DIASX").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function
End Class
