' Computes per-worker day counts for payroll absence, leave and incapacity concepts by counting
' rows in shared in-memory tables, and stores each count in the matching concept's Cap1 and Total
' fields. Each counting routine follows the same path. A manually captured quantity short-circuits
' the calculation. Otherwise a date window is chosen from global parameters and its start is moved
' to the worker's last movement date when that date falls inside the window. The window then feeds
' a DataTable.Select filter on worker key, date and incident type. Shared state comes from
' gPARAMS02 and the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES. The ausentismo
' total reads five other concepts, so those must be computed before it.
Imports System.Data.SqlClient
Imports LORVAVEX.Interprise.Services
Imports System.Math
Imports LORVAVEX.Datos
Imports System.Windows.Forms


Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO


#Region "Formulas para la nomina"

    'DISPONEN DE 2 CAMPOS DE CAPTURA c1,c2

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts unjustified absence days (tipo F rows in gdtFALTAS) for the worker in the period
        ' and stores the count in DIASF. The result is written into the concept entry rather than
        ' returned. Any exception is shown in a message box, and the concept keeps whatever values
        ' it had when the failure happened.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASF").Capturado = True Then
                ' A manually captured quantity overrides the calculation. Total mirrors Cap1 and
                ' no table lookup is done.
                oConceptos("DIASF").Total = oConceptos("DIASF").Cap1
                Exit Function
            End If

            ' Counting only runs when PagoVigencia is "NO". With any other value DIASF is left
            ' untouched by this formula.
            If gPARAMS02.PagoVigencia = "NO" Then

                ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any other value uses
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    ' When the worker's last movement date lies inside the window, the window
                    ' starts there, so absences registered before that movement are not counted.
                    ' Example: a window covering days 1 to 15 with a movement on day 10 becomes
                    ' days 10 to 15. A movement outside the window leaves it unchanged.
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' Builds the filter expression for DataTable.Select. The worker key has its single
                ' quotes doubled so a key containing an apostrophe stays inside the literal. The
                ' date range on fha194 is inclusive at both ends and written as dd/MM/yyyy, and
                ' the last clause matches the incident type letter.
                Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='F')"
                Dim regFaltas() As DataRow = gdtFALTAS.Select(strSql)
                ' Each matching row adds one to the day count. No rows gives 0, which is still
                ' written to the concept.
                cant = regFaltas.Length
                ' For payroll type "1" (compared after trimming) the count is capped at 6.
                ' Example: 8 matching rows become 6 for type "1", while any other payroll type
                ' keeps 8.
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                ' Cap1 and Total both receive the count, so c_DAUS_DiasDeAusentismos finds the
                ' same value in either field.
                oConceptos("DIASF").Cap1 = cant
                oConceptos("DIASF").Total = cant
            End If

        Catch ex As Exception
            ' The error is reported to the user and swallowed, so no exception reaches the caller.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts paternity leave days (tipo PP rows in gdtAUSENTISMOSc) into DPXP. Unlike most
        ' counters here, it runs whatever PagoVigencia holds and applies no 6-day cap.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DPXP").Capturado = True Then
                ' A captured quantity wins. Total copies Cap1 and the lookup is skipped.
                oConceptos("DPXP").Total = oConceptos("DPXP").Cap1
                Exit Function
            End If

            ' The window follows TipoCorteAusentismo, the same parameter used by the gdtFALTAS
            ' counters.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                fhCorteIni = oPeriodo.FechaCorteInicial
                fhCorteFin = oPeriodo.FechaCorteFinal
            Else
                fhCorteIni = oPeriodo.FechaInicial
                fhCorteFin = oPeriodo.FechaFinal
            End If

            'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
            If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                ' Moves the window start to the last movement date only when that date is already
                ' inside the window.
                fhCorteIni = oTrabajador.FechaUltimoMov
            End If

            ' The filter has the same shape as the absence filters, with columns cve146 and
            ' fha194, but it runs against gdtAUSENTISMOSc with type PP.
            Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
            "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
            "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
            "(tipo ='PP')"
            Dim regInci() As DataRow = gdtAUSENTISMOSc.Select(strSql)
            ' The raw row count is stored with no cap, even for payroll type "1".
            cant = regInci.Length
            oConceptos("DPXP").Cap1 = cant
            oConceptos("DPXP").Total = cant

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

#End Region

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts general illness incapacity days from gdtINCAPACIDADES (tipo I, clasificacion E)
        ' into DINCAP. It uses the incapacity cut-off setting rather than the absence one.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DINCAP").Capturado = True Then
                ' A captured quantity makes Total equal Cap1 and ends the formula before any
                ' parameter is read.
                oConceptos("DINCAP").Total = oConceptos("DINCAP").Cap1
                Exit Function
            End If

            ' Nothing is counted unless PagoVigencia is "NO". Otherwise DINCAP keeps its previous
            ' values.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteIncapacidades chooses between cut-off dates ("A") and period dates
                ' independently of TipoCorteAusentismo, so incapacities and absences can use
                ' different windows in the same run.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    ' Same last-movement narrowing as the absence counters. The window end is
                    ' never changed.
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' The incapacity table uses CLAVE_TRABAJADOR and FECHA for key and date. The
                ' clasificacion letter separates E, M and T incapacities that share tipo I.
                Dim strSql As String = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(FECHA>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "FECHA<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='I') and (clasificacion = 'E')"
                Dim regInci() As DataRow = gdtINCAPACIDADES.Select(strSql)
                cant = regInci.Length
                ' Payroll type "1" caps the incapacity count at 6, as with absences.
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                oConceptos("DINCAP").Cap1 = cant
                oConceptos("DINCAP").Total = cant
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    'DISPONEN DE 2 CAMPOS DE CAPTURA c1,c2

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Same procedure as c_DINCAP_DiasIncapacidadEG, but it counts clasificacion M rows into
        ' DIASM.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASM").Capturado = True Then
                oConceptos("DIASM").Total = oConceptos("DIASM").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                Dim strSql As String = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(FECHA>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "FECHA<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='I') and (clasificacion = 'M')"
                Dim regInci() As DataRow = gdtINCAPACIDADES.Select(strSql)
                cant = regInci.Length
                ' Example: 10 maternity rows in the window give 6 for payroll type "1" and 10 for
                ' any other type.
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                oConceptos("DIASM").Cap1 = cant
                oConceptos("DIASM").Total = cant
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts clasificacion T incapacity rows into DIAST with the same window, cap and capture
        ' rules as the other incapacity counters.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIAST").Capturado = True Then
                oConceptos("DIAST").Total = oConceptos("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' The filter differs from the E and M versions only in the clasificacion letter.
                Dim strSql As String = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(FECHA>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "FECHA<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='I') and (clasificacion = 'T')"
                Dim regInci() As DataRow = gdtINCAPACIDADES.Select(strSql)
                cant = regInci.Length
                ' The count is capped at 6 for payroll type "1".
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                oConceptos("DIAST").Cap1 = cant
                oConceptos("DIAST").Total = cant
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    'DISPONEN DE 2 CAMPOS DE CAPTURA c1,c2

    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts tipo O rows from gdtFALTAS into DIASO. Its result is one of the five terms summed
        ' into DAUS.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASO").Capturado = True Then
                oConceptos("DIASO").Total = oConceptos("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    ' Narrows the window start to the last movement date when it falls inside the
                    ' window.
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' The type letter is concatenated as a separate literal but produces the same tipo
                ' ='O' clause as a fixed string would.
                Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='" & "O" & "')"
                Dim regFaltas() As DataRow = gdtFALTAS.Select(strSql)
                cant = regFaltas.Length
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                ' Both fields get the count, keeping Cap1 and Total consistent for the DAUS sum.
                oConceptos("DIASO").Cap1 = cant
                oConceptos("DIASO").Total = cant
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function


    'DISPONEN DE 2 CAMPOS DE CAPTURA c1,c2

    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts tipo P rows from gdtFALTAS into DIASP, following the same steps as the DIASF
        ' formula.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASP").Capturado = True Then
                oConceptos("DIASP").Total = oConceptos("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='" & "P" & "')"
                Dim regFaltas() As DataRow = gdtFALTAS.Select(strSql)
                cant = regFaltas.Length
                ' Capped at 6 for payroll type "1", like the other gdtFALTAS counters.
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                oConceptos("DIASP").Cap1 = cant
                oConceptos("DIASP").Total = cant
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    'DISPONEN DE 2 CAMPOS DE CAPTURA c1,c2    

    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts tipo R rows from gdtFALTAS into DIASR. Each matching row counts as one, whatever
        ' else the row holds.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASR").Capturado = True Then
                oConceptos("DIASR").Total = oConceptos("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' The filter shape is unchanged. Only the type letter selects retardo rows.
                Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='" & "R" & "')"
                Dim regFaltas() As DataRow = gdtFALTAS.Select(strSql)
                cant = regFaltas.Length
                'FORZAR 6 DIAS DE PAGO PARA RETARDO
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                oConceptos("DIASR").Cap1 = cant
                oConceptos("DIASR").Total = cant
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts tipo S rows from gdtFALTAS into DIASS, the last of the five concepts summed by
        ' c_DAUS_DiasDeAusentismos.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASS").Capturado = True Then
                oConceptos("DIASS").Total = oConceptos("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='" & "S" & "')"
                Dim regFaltas() As DataRow = gdtFALTAS.Select(strSql)
                cant = regFaltas.Length
                ' Capped at 6 for payroll type "1".
                If oTrabajador.ClaveTipoNomina.Trim = "1" And cant > 6 Then cant = 6
                oConceptos("DIASS").Cap1 = cant
                oConceptos("DIASS").Total = cant
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Builds the total of absence-type days by adding DIASF, DIASO, DIASP, DIASR and DIASS. It
        ' reads their current Cap1 and Total, so those formulas must run first; otherwise whatever
        ' values they hold at that moment are summed.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0

            ' With PagoVigencia other than "NO", DAUS is left unchanged. There is no
            ' captured-value shortcut here, so a manual DAUS entry is overwritten whenever the sum
            ' runs.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give DAUS 6. Cap1 and
                ' Total are summed separately, and a captured entry contributes its Cap1 to both
                ' sums because its Total was set equal to Cap1. DIASC, DPXP and the incapacity
                ' concepts are not part of this sum.
                oConceptos("DAUS").Cap1 = oConceptos("DIASF").Cap1 + oConceptos("DIASO").Cap1 + _
                        oConceptos("DIASP").Cap1 + oConceptos("DIASR").Cap1 + oConceptos("DIASS").Cap1
                oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DIASO").Total + _
                        oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts paid leave days (tipo C rows in gdtAUSENTISMOSc) into DIASC.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim fhCorteFin As Date
            Dim fhCorteIni As Date
            Dim cant As Integer = 0
            'CAMBIO 3.0.7
            If oConceptos("DIASC").Capturado = True Then
                ' A captured quantity makes Total equal Cap1 and skips the lookup.
                oConceptos("DIASC").Total = oConceptos("DIASC").Cap1
                Exit Function
            End If

            ' Gated by PagoVigencia like most counters, but with no 6-day cap for payroll type
            ' "1".
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fhCorteIni = oPeriodo.FechaCorteInicial
                    fhCorteFin = oPeriodo.FechaCorteFinal
                Else
                    fhCorteIni = oPeriodo.FechaInicial
                    fhCorteFin = oPeriodo.FechaFinal
                End If

                'CAMBIO PARA ULTIMO MOVIMIENTO O ALTA
                If oTrabajador.FechaUltimoMov >= fhCorteIni And oTrabajador.FechaUltimoMov <= fhCorteFin Then
                    fhCorteIni = oTrabajador.FechaUltimoMov
                End If

                ' Uses the cve146 and fha194 columns of gdtAUSENTISMOSc, the same layout the
                ' paternity leave filter relies on.
                Dim strSql As String = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(fhCorteIni, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(fhCorteFin, "dd/MM/yyyy") & "') and " & _
                "(tipo ='" & "C" & "')"
                Dim regAusenPS() As DataRow = gdtAUSENTISMOSc.Select(strSql)
                cant = regAusenPS.Length
                ' Only Total receives the count. Cap1 keeps whatever it held before, so in this
                ' branch Cap1 and Total can differ.
                oConceptos("DIASC").Total = cant 'CAMBIO 3.0.7 SE QUITO LA ASIGNACION A CAPTURA DE DIAS
            End If

        Catch ex As Exception
            ' The error is shown to the user and swallowed, so DIASC keeps its previous values.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

End Class
