' Computes per-worker day counts for the attendance concepts of one payroll period. It does this
' by counting matching rows in the shared tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES,
' filtered by the worker's trimmed key, a date window and a type code. Each method receives the
' worker, the period and the concept collection, and delivers its result only by writing Cap1
' and/or Total of one concept; the function value itself is never set. All methods except c_DAUS
' keep a captured value first, and all but c_DPXP act only when gPARAMS02.PagoVigencia is "NO".
' c_DAUS adds up five concepts written by the other methods, so it must run after them, and errors
' are shown in a message box rather than rethrown.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLS_QUERYS
Imports LORVAVEX.ESPIRIT.COMPONENTES
Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO
#Region "CMP_ASIS"
    ''' <summary>
    ''' Counts type F rows of gdtFALTAS for the worker inside the cut window and stores the count in
    ''' DIASF. When PagoVigencia is anything other than "NO", nothing is written, so DIASF keeps
    ''' whatever Cap1 and Total it already held.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASF").Capturado Then
                ' A captured concept is authoritative: Total mirrors the entered Cap1 and the
                ' table lookup is skipped entirely.
                gCon.Item("DIASF").Total = gCon.Item("DIASF").Cap1
                Exit Function
            End If

            'Pagar vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" selects the period's cut dates; any other value falls
                ' back to the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                ' A last movement inside the window pulls the start forward to that date. Example:
                ' a window of 01/03 to 15/03 with FechaUltimoMov 10/03 becomes 10/03 to 15/03,
                ' while a movement on 20/03 or before 01/03 leaves it unchanged. Both comparisons
                ' are inclusive, so movements on 01/03 or 15/03 also qualify.
                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If
                ' The filter for DataTable.Select combines the trimmed worker key, an inclusive
                ' date range written as dd/MM/yyyy text on both ends, and the one-letter type
                ' code.
                SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                drSQL = gdtFALTAS.Select(SQL)

                ' Each matching row counts as one day, so two rows for the same date count twice,
                ' and no rows give zero.
                nDias = drSQL.Length

                ' For payroll type "1" (after trimming) the count is capped at six: 8 rows yield
                ' 6, while 4 rows stay 4. Other payroll types keep the raw count.
                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If

                ' Cap1 and Total receive the same value, so c_DAUS, which sums each field
                ' separately, gets equal figures from this concept.
                gCon.Item("DIASF").Cap1 = nDias
                gCon.Item("DIASF").Total = nDias
            End If

        Catch ex As Exception
            ' The error is only displayed. The concept keeps whatever values it had before the
            ' failure, and the caller carries on as if the call succeeded.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts PP rows of gdtAUSENTISMOSc into DPXP. Unlike the absence counters, it runs regardless
    ''' of PagoVigencia and applies no six-day cap, so the raw row count is stored whenever the
    ''' concept is not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DPXP").Capturado Then
                gCon.Item("DPXP").Total = gCon.Item("DPXP").Cap1
                Exit Function
            End If

            ' The window choice follows TipoCorteAusentismo, exactly as in the absence counters.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                FechaCorteInicial = gPer.FechaCorteInicial
                FechaCorteFinal = gPer.FechaCorteFinal
            Else
                FechaCorteInicial = gPer.FechaInicial
                FechaCorteFinal = gPer.FechaFinal
            End If

            If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                FechaCorteInicial = gTrab.FechaUltimoMov
            End If
            ' The same cve146/fha194 filter as the absence counters, with type PP. It is run
            ' against gdtAUSENTISMOSc rather than gdtFALTAS.
            SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
            drSQL = gdtAUSENTISMOSc.Select(SQL)
            nDias = drSQL.Length

            gCon.Item("DPXP").Cap1 = nDias
            gCon.Item("DPXP").Total = nDias

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#Region "INCAPACIDADES"
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DINCAP").Capturado Then
                gCon.Item("DINCAP").Total = gCon.Item("DINCAP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                'Pagar vigencia
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                ' The same movement rule as the absence counters, so an incapacity window can also
                ' start on the worker's last movement date.
                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If
                ' Both tipo and clasificacion must match. The three incapacity methods differ only
                ' in the clasificacion letter (E, M, T) and the concept they write.
                SQL = "(CLAVE_TRABAJADOR='" & gTrab.Clave.Trim & "') and (FECHA>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                drSQL = gdtINCAPACIDADES.Select(SQL)

                nDias = drSQL.Length
                ' The same cap as the absence counters: payroll type "1" limits the count to six.
                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If
                gCon.Item("DINCAP").Cap1 = nDias
                gCon.Item("DINCAP").Total = nDias
            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts clasificacion M incapacity rows into DIASM, with the same window, cap and
    ''' PagoVigencia gate as c_DINCAP.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASM").Capturado Then
                gCon.Item("DIASM").Total = gCon.Item("DIASM").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                'Pagar vigencia
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If

                ' Only the clasificacion letter M differs from c_DINCAP's filter.
                SQL = "(CLAVE_TRABAJADOR='" & gTrab.Clave.Trim & "') and (FECHA>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                drSQL = gdtINCAPACIDADES.Select(SQL)

                nDias = drSQL.Length

                ' For example, 10 matching rows for a payroll type "1" worker give DIASM 6.
                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If
                gCon.Item("DIASM").Cap1 = nDias
                gCon.Item("DIASM").Total = nDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts clasificacion T incapacity rows into DIAST; its structure and rules match c_DINCAP.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIAST").Capturado Then
                gCon.Item("DIAST").Total = gCon.Item("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                'Pagar vigencia
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If

                ' Only the clasificacion letter T differs from c_DINCAP's filter.
                SQL = "(CLAVE_TRABAJADOR='" & gTrab.Clave.Trim & "') and (FECHA>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                drSQL = gdtINCAPACIDADES.Select(SQL)

                nDias = drSQL.Length

                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If
                gCon.Item("DIAST").Cap1 = nDias
                gCon.Item("DIAST").Total = nDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Counts type O rows of gdtFALTAS into DIASO. DIASO is one of the five inputs summed by
    ''' c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date

        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO

            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASO").Capturado Then
                gCon.Item("DIASO").Total = gCon.Item("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If

                ' The same worker and date filter as DIASF, with type O.
                SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                drSQL = gdtFALTAS.Select(SQL)

                nDias = drSQL.Length

                ' The six-day cap for payroll type "1" is applied before storing, so c_DAUS
                ' receives the capped figure.
                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If

                gCon.Item("DIASO").Cap1 = nDias
                gCon.Item("DIASO").Total = nDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type P rows of gdtFALTAS into DIASP, another input to c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date

        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO

            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASP").Capturado Then
                gCon.Item("DIASP").Total = gCon.Item("DIASP").Cap1
                Exit Function
            End If


            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If

                ' The same worker and date filter as DIASF, with type P.
                SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                drSQL = gdtFALTAS.Select(SQL)

                nDias = drSQL.Length

                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If

                gCon.Item("DIASP").Cap1 = nDias
                gCon.Item("DIASP").Total = nDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type R rows of gdtFALTAS into DIASR, which is included in the c_DAUS total.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date

        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO

            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASR").Capturado Then
                gCon.Item("DIASR").Total = gCon.Item("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                'Pagar vigencia
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If
                ' The same worker and date filter as DIASF, with type R.
                SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                drSQL = gdtFALTAS.Select(SQL)
                nDias = drSQL.Length
                ' Each R row counts as one day toward DIASR, subject to the same six-row cap for
                ' payroll type "1".
                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If

                gCon.Item("DIASR").Cap1 = nDias
                gCon.Item("DIASR").Total = nDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type S rows of gdtFALTAS into DIASS, the last of the five inputs to c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date

        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO

            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASS").Capturado Then
                gCon.Item("DIASS").Total = gCon.Item("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                'Pagar vigencia
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If

                ' The same worker and date filter as DIASF, with type S.
                SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                drSQL = gdtFALTAS.Select(SQL)
                nDias = drSQL.Length
                If gTrab.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                    nDias = 6
                End If
                gCon.Item("DIASS").Cap1 = nDias
                gCon.Item("DIASS").Total = nDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
#End Region
#Region "CMP_ASIS1"
    ''' <summary>
    ''' Sets DAUS to the sum of DIASF, DIASO, DIASP, DIASR and DIASS, adding Cap1 and Total
    ''' separately. It reads no table and ignores DAUS's own Capturado flag, so whenever
    ''' PagoVigencia is "NO", the sum replaces any entered DAUS value. If called before the five
    ''' counters, it adds whatever values those concepts held from earlier.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Pagar vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If

                'ACUMULAR AUS
                gCon.Item("DAUS").Cap1 = _
                gCon.Item("DIASF").Cap1 + gCon.Item("DIASO").Cap1 + gCon.Item("DIASP").Cap1 + _
                gCon.Item("DIASR").Cap1 + gCon.Item("DIASS").Cap1

                ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give 6 in both Cap1 and
                ' Total. DPXP, DIASC and the incapacity concepts are not part of this sum.
                gCon.Item("DAUS").Total = _
                gCon.Item("DIASF").Total + gCon.Item("DIASO").Total + gCon.Item("DIASP").Total + _
                gCon.Item("DIASR").Total + gCon.Item("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type C rows of gdtAUSENTISMOSc into DIASC. It has no six-day cap, and DIASC is not
    ''' included in c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCon As CLS_COLLECTION_CONCEPTOS
        Dim drSQL() As DataRow
        Dim SQL As String
        Dim gTrab As CLS_TRABAJADORc
        Dim gPer As CLS_PERIODO
        Dim nDias As Integer = 0
        Dim FechaCorteInicial As Date
        Dim FechaCorteFinal As Date
        Try

            gTrab = mTRABAJADOR
            gCon = mCONCEPTOS
            gPer = mPERIODO
            nDias = 0

            'Si el dato ya existe, respetar dato capturado
            If gCon.Item("DIASC").Capturado Then
                gCon.Item("DIASC").Total = gCon.Item("DIASC").Cap1
                Exit Function
            End If

            'Pagar vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteInicial = gPer.FechaCorteInicial
                    FechaCorteFinal = gPer.FechaCorteFinal
                Else
                    FechaCorteInicial = gPer.FechaInicial
                    FechaCorteFinal = gPer.FechaFinal
                End If

                If gTrab.FechaUltimoMov >= FechaCorteInicial And gTrab.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = gTrab.FechaUltimoMov
                End If
                ' The same cve146/fha194 filter as the absence counters, with type C, run against
                ' gdtAUSENTISMOSc.
                SQL = "(cve146='" & gTrab.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                drSQL = gdtAUSENTISMOSc.Select(SQL)
                nDias = drSQL.Length
                ' Only Total is written here; Cap1 keeps its previous value, so DIASC's Cap1 does
                ' not reflect this count.
                gCon.Item("DIASC").Total = nDias

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
#End Region
End Class
