' Counts a worker's absence, leave and incapacity days for one payroll period and writes the
' counts into the concept collection, keyed by concept code. Most methods follow the same steps.
' If the concept was captured by hand, Total copies Cap1 and the method stops. Otherwise it picks
' a date window from gPARAMS02 and the period, moves the window start up to the worker's last
' movement date when that date falls inside, filters a shared DataTable (gdtAUSENTISMOSc,
' gdtINCAPACIDADES or gdtFALTAS) and takes the row count. c_DAUS sums five other concepts, so they
' must be computed before it. Errors go to a message box and are swallowed; no method returns a
' value.
#Region "Imports"

Imports LORVAVEX.ESPIRIT
Imports Evrera.BDOperaciones

#End Region

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO


#Region "Formulas"

#Region "Ausentismos"

    ''' <summary>
    ''' Counts 'PP' rows in gdtAUSENTISMOSc. Unlike most methods here, it is not gated on
    ''' gPARAMS02.PagoVigencia and its count is never capped, so it runs whatever the
    ''' validity-payment setting is.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            ' A captured concept keeps the value typed into Cap1. Total is set to match so that
            ' anything reading Total sees the captured figure, and no table lookup happens.
            If oCONCEPTOS("DPXP").Capturado = True Then
                oCONCEPTOS("DPXP").Total = oCONCEPTOS("DPXP").Cap1
                Exit Function
            End If

            Dim Where As String
            Dim FechaFinal As Date

            ' Only the exact value "A" selects the cut dates. Any other value, including an empty
            ' one, falls through to the period's own start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                FechaInicial = oPERIODO.FechaCorteInicial
                FechaFinal = oPERIODO.FechaCorteFinal
            Else
                FechaInicial = oPERIODO.FechaInicial
                FechaFinal = oPERIODO.FechaFinal
            End If
            ' Both bounds are inclusive. For example, with a window from the 1st to the 15th and a
            ' last movement on the 10th, the search starts on the 10th. With a last movement on
            ' the 20th, or before the 1st, the window stays as it is.
            If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                FechaInicial = oTRABAJADOR.FechaUltimoMov
            End If
            ' The worker key is trimmed, and both dates are written as dd/MM/yyyy inside single
            ' quotes. If the filter cannot be parsed, Select throws and the Catch below reports
            ' it.
            Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
            dw = gdtAUSENTISMOSc.Select(Where)
            cta = dw.Length
            ' Each matching row adds one to the count. Both fields are overwritten, so a search
            ' with no rows writes 0 and clears whatever the concept held before.
            oCONCEPTOS("DPXP").Cap1 = cta
            oCONCEPTOS("DPXP").Total = cta
        Catch ex As Exception
            ' The exception is swallowed after the message. Any assignment already made stays in
            ' place, and the caller carries on without knowing the count failed.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity rows (tipo 'I', clasificacion 'E') in gdtINCAPACIDADES.
    ''' Cap1 and Total always hold the same count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DINCAP").Capturado = True Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
                Exit Function
            End If
            ' Only the exact text "NO" runs the count. For any other value the concept is left
            ' untouched, so Cap1 and Total keep whatever earlier processing put there.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                ' Incapacities use their own cut-type setting, TipoCorteIncapacidades. Incapacity
                ' windows and absence windows can therefore differ within the same run.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' This table uses the columns CLAVE_TRABAJADOR and FECHA instead of cve146 and
                ' fha194. The incapacity kind is chosen by the clasificacion column, not by tipo.
                Where = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                dw = gdtINCAPACIDADES.Select(Where)
                cta = dw.Length
                ' For payroll type "1" the count is capped at 6. For example, 9 matching rows give
                ' 6, while 4 rows stay 4. Other payroll types are not capped. The type key is
                ' trimmed, so " 1" also matches.
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                oCONCEPTOS("DINCAP").Cap1 = cta
                oCONCEPTOS("DINCAP").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity rows (clasificacion 'M'). Apart from that value, the concept
    ''' code and the message text, it is line for line the same as c_DINCAP, so changes to one
    ''' usually belong in both.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASM").Capturado = True Then
                oCONCEPTOS("DIASM").Total = oCONCEPTOS("DIASM").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' Only the clasificacion value 'M' sets this apart from the other incapacity
                ' counts.
                Where = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                dw = gdtINCAPACIDADES.Select(Where)
                cta = dw.Length
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                oCONCEPTOS("DIASM").Cap1 = cta
                oCONCEPTOS("DIASM").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity rows (clasificacion 'T') the same way, including the cap of 6
    ''' for payroll type "1" and the incapacity cut type.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIAST").Capturado = True Then
                oCONCEPTOS("DIAST").Total = oCONCEPTOS("DIAST").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' The 'T' classification, like 'E' and 'M', is matched exactly, so rows with other
                ' classifications or tipos are never counted here.
                Where = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                dw = gdtINCAPACIDADES.Select(Where)
                cta = dw.Length
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                oCONCEPTOS("DIAST").Cap1 = cta
                oCONCEPTOS("DIAST").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'O' rows in gdtFALTAS. It uses the absence cut type, TipoCorteAusentismo, instead of
    ''' the incapacity one. Its Cap1 and Total feed the sum in c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASO").Capturado = True Then
                oCONCEPTOS("DIASO").Total = oCONCEPTOS("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' gdtFALTAS uses the same column names as gdtAUSENTISMOSc (cve146, fha194, tipo).
                ' Only the table and the tipo letter select what is counted.
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                dw = gdtFALTAS.Select(Where)
                cta = dw.Length
                ' Capping happens before the count is stored, so c_DAUS adds at most 6 from this
                ' concept for payroll type "1".
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                oCONCEPTOS("DIASO").Cap1 = cta
                oCONCEPTOS("DIASO").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unpaid-leave rows (tipo 'P') in gdtFALTAS. Its result is one of the five terms summed
    ''' by c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASP").Capturado = True Then
                oCONCEPTOS("DIASP").Total = oCONCEPTOS("DIASP").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' Only tipo 'P' is matched. It is a different code from the 'PP' used by c_DPXP,
                ' which also searches another table.
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                dw = gdtFALTAS.Select(Where)
                cta = dw.Length
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                oCONCEPTOS("DIASP").Cap1 = cta
                oCONCEPTOS("DIASP").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tardiness rows (tipo 'R') in gdtFALTAS. The result is a number of rows, not minutes
    ''' or hours: each row adds one.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASR").Capturado = True Then
                oCONCEPTOS("DIASR").Total = oCONCEPTOS("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                dw = gdtFALTAS.Select(Where)
                cta = dw.Length
                ' The same cap applies to tardiness. For payroll type "1", 8 rows are recorded as
                ' 6.
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                oCONCEPTOS("DIASR").Cap1 = cta
                oCONCEPTOS("DIASR").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts suspension rows (tipo 'S') in gdtFALTAS with the same gating, window and cap as the
    ''' other gdtFALTAS counts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASS").Capturado = True Then
                oCONCEPTOS("DIASS").Total = oCONCEPTOS("DIASS").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                dw = gdtFALTAS.Select(Where)
                cta = dw.Length
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And cta > 6 Then
                    cta = 6
                End If
                ' Cap1 gets the capped count, and so does Total. c_DAUS reads both fields from
                ' this concept.
                oCONCEPTOS("DIASS").Cap1 = cta
                oCONCEPTOS("DIASS").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the absence total from concepts DIASF, DIASO, DIASP, DIASR and DIASS. It has no
    ''' captured check, so it is recomputed on every call whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            ' When PagoVigencia is anything other than "NO", DAUS keeps its previous Cap1 and
            ' Total, even if the five source concepts changed.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately. A captured source adds its captured Cap1
                ' to both sums, because its Total was set equal to it. For example, with DIASF 2,
                ' DIASO 0, DIASP 1, DIASR 3 and DIASS 0, both sums are 6. If this runs before the
                ' sources are computed, it adds stale or default values.
                oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'PE' absences from the worker's own table returned by GetAusentismos, not from the
    ''' shared tables. It uses only the period's start and end dates, with no cut-type setting, no
    ''' last-movement adjustment and no PagoVigencia gate.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' cta is declared outside the Try and starts at 0. So when the worker has no absence
        ' table, the assignment below writes 0.
        Dim cta As Integer = 0
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim dt As DataTable
            Dim dw() As DataRow

            If oCONCEPTOS("DPE").Capturado = True Then
                oCONCEPTOS("DPE").Total = oCONCEPTOS("DPE").Cap1
                Exit Function
            End If
            dt = oTRABAJADOR.GetAusentismos
            ' When GetAusentismos returns Nothing, the lookup is skipped and Total is set to 0
            ' rather than being left as it was.
            If Not dt Is Nothing Then
                Dim Where As String
                ' Here the dates are date literals in #MM/dd/yyyy# form, which the DataTable
                ' expression syntax reads as month first. For a period from the 1st to the 15th of
                ' March, the filter reads #03/01/…# through #03/15/…#. The IN list currently holds
                ' only 'PE'.
                Where = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                dw = dt.Select(Where)
                cta = dw.Length
            End If
            ' Only Total is written. Cap1 keeps its previous value, unlike most other methods in
            ' this region.
            oCONCEPTOS("DPE").Total = cta

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'C' rows in gdtAUSENTISMOSc, gated on PagoVigencia and with no cap. Only Total
    ''' receives the count; Cap1 is never written here.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASC").Capturado = True Then
                oCONCEPTOS("DIASC").Total = oCONCEPTOS("DIASC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                dw = gdtAUSENTISMOSc.Select(Where)
                cta = dw.Length
                ' Because Cap1 is not set, a later captured run of this concept uses whatever Cap1
                ' already held, not this count.
                oCONCEPTOS("DIASC").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'D' rows in gdtAUSENTISMOSc using the absence cut type and the last-movement
    ''' adjustment. There is no cap, so every matching row in the window counts.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DDESC").Capturado = True Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                dw = gdtAUSENTISMOSc.Select(Where)
                cta = dw.Length
                ' Zero matching rows writes 0 to Total. Cap1 is left as it was.
                oCONCEPTOS("DDESC").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'X' rows in gdtAUSENTISMOSc with the same pattern as c_DDESC: gated on PagoVigencia,
    ''' uncapped, and writing only Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim dw() As DataRow
            Dim cta As Integer = 0

            If oCONCEPTOS("DIASX").Capturado = True Then
                oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Where As String
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                If (oTRABAJADOR.FechaUltimoMov >= FechaInicial) And (oTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                ' The window may start at the worker's last movement date, so 'X' rows dated
                ' before it in the same period are not counted.
                Where = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                dw = gdtAUSENTISMOSc.Select(Where)
                cta = dw.Length
                oCONCEPTOS("DIASX").Total = cta
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

#End Region

#End Region


End Class
