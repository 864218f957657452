' Computes payroll day counts for a worker in a pay period, covering justified absences, three
' kinds of incapacity, several kinds of permission or absence, and rest days. Each counting method
' follows the same path. A hand-captured value in the concept's Cap1 wins and is copied to Total.
' Otherwise, when gPARAMS02.PagoVigencia is "NO", the method picks a date window from the period,
' filters one of the global tables gdtFALTAS, gdtINCAPACIDADES or gdtAUSENTISMOSc by worker key,
' date and type, and counts the matching rows as days. Results go into the shared concept
' collection rather than the function's return value. c_DAUS_DiasDeAusentismos adds up other
' concepts' figures, so it must run after the methods that fill them in.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO


#Region "Faltas"

    ''' <summary>
    ''' Counts justified-absence days as rows of type 'J' in gdtFALTAS for this worker inside the
    ''' period window, and stores the count in the DIASJ concept's Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            Dim xstr As String

            ' A captured concept holds a user-entered figure in Cap1, so that figure becomes Total
            ' and the table lookup is skipped entirely.
            If xCON("DIASJ").Capturado = True Then
                xCON("DIASJ").Total = xCON("DIASJ").Cap1
            Else
                ' For any PagoVigencia value other than "NO", neither Cap1 nor Total is touched,
                ' so DIASJ keeps whatever values it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo "A" counts against the period's cut-off dates; any other
                    ' value counts against the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If
                    ' When the worker's last movement date falls inside the window, the window
                    ' starts there instead, so earlier rows are not counted. Example: window 01/03
                    ' to 15/03 with FechaUltimoMov 10/03 counts 10/03 through 15/03. A movement
                    ' date outside the window leaves it unchanged.
                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov

                    ' Filter for DataTable.Select: the trimmed worker key must match cve146,
                    ' fha194 must lie between the two dates with both ends included, and tipo must
                    ' be 'J'. The dates are written into the expression as dd/MM/yyyy text.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                           "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                           "(tipo ='J')"

                    ' Each matching row stands for one day. No matches gives an empty array and a
                    ' count of 0, which is still written to the concept and overwrites earlier
                    ' values.
                    PersonalRecords = gdtFALTAS.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' Periods whose category starts with "S" are capped at 6 days. For example, 8
                    ' rows give 6 and 5 rows stay 5. An empty Categoria yields "" from Mid, so no
                    ' cap applies.
                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    ' Both Cap1 and Total get the count, so later sums such as DAUS see the same
                    ' figure whichever field they read.
                    xCON("DIASJ").Cap1 = xCont
                    xCON("DIASJ").Total = xCont

                End If

            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASJ	DIAS DE FALTA JUSTIFICADA

        Catch ex As Exception
            ' Any exception is reported in a message box and swallowed, so the payroll run goes on
            ' with DIASJ as it stood when the error occurred.
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try

    End Function


#End Region

#Region "Incapacidades"

    ''' <summary>
    ''' Counts general-illness incapacity days as rows in gdtINCAPACIDADES with tipo 'I' and
    ''' clasificacion 'E'. Unlike its sibling methods, it applies no 6-day cap for "S" periods.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim x As Integer
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0
            x = 0


            Dim xstr As String


            ' Captured values take priority here as well, so Cap1 becomes Total without consulting
            ' the incapacity table.
            If xCON("DINCAP").Capturado = True Then
                xCON("DINCAP").Total = xCON("DINCAP").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Incapacity methods choose their window by TipoCorteIncapacidades, not by the
                    ' absence setting, so the two kinds of concept can use different windows in
                    ' the same run.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If
                    ' Same start adjustment as the absence methods: a last movement inside the
                    ' window moves its start forward to that date.
                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov
                    ' gdtINCAPACIDADES uses the columns CLAVE_TRABAJADOR and FECHA rather than
                    ' cve146 and fha194, and is narrowed further by clasificacion 'E'. Both date
                    ' bounds are inclusive.
                    xstr = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "') and " & _
                           "(FECHA>='" & Format(xFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                           "(tipo ='I') and (clasificacion = 'E')"

                    PersonalRecords = gdtINCAPACIDADES.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' The uncapped count goes to both fields, and DAUS later adds it into the
                    ' total absence figure.
                    xCON("DINCAP").Cap1 = xCont
                    xCON("DINCAP").Total = xCont


                End If
            End If
            'CONCEPTO: DINCAP	DIAS DE INCAPACIDAD ENFERMEDAD GENERAL

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts maternity incapacity days: rows in gdtINCAPACIDADES with tipo 'I' and clasificacion
    ''' 'M', limited to 6 for "S" periods. DAUS does not add this concept into its sum.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            Dim xstr As String

            If xCON("DIASM").Capturado = True Then
                xCON("DIASM").Total = xCON("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses the incapacity cut-off setting, the same as DINCAP and DIAST.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov
                    ' Same filter shape as DINCAP, differing only in clasificacion 'M'.
                    xstr = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "') and " & _
                          "(FECHA>='" & Format(xFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                          "(tipo ='I') and (clasificacion = 'M')"

                    PersonalRecords = gdtINCAPACIDADES.Select(xstr)
                    xCont = PersonalRecords.Length

                    ' Example: 10 maternity rows in a period whose category starts with "S" give
                    ' 6. In any other period they stay 10.
                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    xCON("DIASM").Cap1 = xCont
                    xCON("DIASM").Total = xCont
                End If
            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASM	DIAS DE INCAPACIDAD MATERNIDAD

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts work-risk incapacity days: rows in gdtINCAPACIDADES with tipo 'I' and clasificacion
    ''' 'T', capped at 6 for "S" periods. DAUS does not include this concept either.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer

        Dim xstr As String
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            If xCON("DIAST").Capturado = True Then
                xCON("DIAST").Total = xCON("DIAST").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    ' A last movement inside the window narrows it to start at that date, so rows
                    ' before the movement drop out.
                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov

                    ' Differs from the maternity filter only in clasificacion 'T'.
                    xstr = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "') and " & _
                            "(FECHA>='" & Format(xFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='I') and (clasificacion = 'T')"

                    PersonalRecords = gdtINCAPACIDADES.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' The same 6-day limit as the other capped concepts applies.
                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    xCON("DIAST").Cap1 = xCont
                    xCON("DIAST").Total = xCont


                End If
            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIAST	DIAS DE INCAPACIDAD RIESGO TRABAJO

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function


#End Region

#Region "Ausentismos"

    ''' <summary>
    ''' Counts solidarity-permission days as rows of tipo 'O' in gdtFALTAS, capped at 6 for "S"
    ''' periods. The result feeds DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xstr As String
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            If xCON("DIASO").Capturado = True Then
                xCON("DIASO").Total = xCON("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov

                    ' Absence-table filter: worker key on cve146, inclusive range on fha194, tipo
                    ' 'O'.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='O')"

                    PersonalRecords = gdtFALTAS.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' Example: 7 rows in an "S" period give 6.
                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    xCON("DIASO").Cap1 = xCont
                    xCON("DIASO").Total = xCont

                End If
            End If


            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASO	DIAS DE PERMISO SOLIDARIO

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts unpaid-permission days as rows of tipo 'P' in gdtFALTAS, with the same capture,
    ''' window and cap rules as DIASO. DAUS includes the result.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            Dim xstr As String

            If xCON("DIASP").Capturado = True Then
                xCON("DIASP").Total = xCON("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses the absence cut-off setting to choose between cut-off dates and period
                    ' dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal

                    End If

                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov

                    ' Only the tipo letter 'P' separates this filter from the other gdtFALTAS
                    ' counts.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='P')"

                    PersonalRecords = gdtFALTAS.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' The cap applies before the count is stored, so Cap1 and Total both hold the
                    ' limited value.
                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    xCON("DIASP").Cap1 = xCont
                    xCON("DIASP").Total = xCont
                End If

            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASP	DIAS DE PERMISO SIN SUELDO

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tardiness records as rows of tipo 'R' in gdtFALTAS, one per row. The same capture,
    ''' window and 6-day cap rules apply, and DAUS adds the result.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            Dim xstr As String

            If xCON("DIASR").Capturado = True Then
                xCON("DIASR").Total = xCON("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    ' With the movement date inside the window, only tardiness recorded from that
                    ' date onward is counted.
                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov

                    ' Filter differs from the other absence counts only in tipo 'R'.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                        "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='R')"

                    PersonalRecords = gdtFALTAS.Select(xstr)

                    xCont = PersonalRecords.Length

                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    xCON("DIASR").Cap1 = xCont
                    xCON("DIASR").Total = xCont

                End If
            End If


            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASR	DIAS DE RETARDO

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts suspension days as rows of tipo 'S' in gdtFALTAS. Capture, window and cap follow the
    ''' same rules, and the result goes into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0

            Dim xstr As String

            If xCON("DIASS").Capturado = True Then
                xCON("DIASS").Total = xCON("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    ' The window start moves to the last movement date when that date lies inside
                    ' the window.
                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov

                    ' Only rows of tipo 'S' count here.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='S')"

                    PersonalRecords = gdtFALTAS.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' The 6-day limit is tested against the period category, not against the tipo
                    ' letter, even though both use "S".
                    If Mid(xPERIODO.Categoria, 1, 1) = "S" And xCont > 6 Then xCont = 6

                    xCON("DIASS").Cap1 = xCont
                    xCON("DIASS").Total = xCont
                End If

            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASS	DIAS DE SUSPENDIDO

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the total absence days by adding seven other concepts: DIASF, DIASO, DIASP, DIASR,
    ''' DIASS, DIASJ and DINCAP. DIASM, DIAST, DIASC and DDESC are not included. There is no
    ''' Capturado check, so when PagoVigencia is "NO" the sum always overwrites DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xstr As String
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0


            ' For any other PagoVigencia value, DAUS keeps its previous Cap1 and Total.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFecha1 = xPERIODO.FechaCorteInicial
                    xFecha2 = xPERIODO.FechaCorteFinal
                Else
                    xFecha1 = xPERIODO.FechaInicial
                    xFecha2 = xPERIODO.FechaFinal
                End If

                If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov
                ' Cap1 and Total are summed separately because a captured concept may hold
                ' different figures in each until its own method has run. Example: DIASF 2, DIASJ
                ' 1, DINCAP 3 and the rest 0 give 6.
                xCON("DAUS").Cap1 = xCON("DIASF").Cap1 + xCON("DIASO").Cap1 + xCON("DIASP").Cap1 + _
                                    xCON("DIASR").Cap1 + xCON("DIASS").Cap1 + xCON("DIASJ").Cap1 + xCON("DINCAP").Cap1
                ' This runs on whatever the seven concepts hold at call time, so running it before
                ' their methods gives a stale sum.
                xCON("DAUS").Total = xCON("DIASF").Total + xCON("DIASO").Total + xCON("DIASP").Total + _
                                     xCON("DIASR").Total + xCON("DIASS").Total + xCON("DIASJ").Total + xCON("DINCAP").Total

            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DAUS		DIAS DE AUSENTISMOS


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts paid-permission days as rows of tipo 'C' in gdtAUSENTISMOSc. It writes only Total and
    ''' applies no 6-day cap. DAUS does not include it.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO

        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xstr As String
        Dim xFecha1 As Date
        Dim xFecha2 As Date

        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0


            If xCON("DIASC").Capturado = True Then
                xCON("DIASC").Total = xCON("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov
                    ' Same column names as the gdtFALTAS filters (cve146, fha194), but applied to
                    ' the separate gdtAUSENTISMOSc table.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='C')"

                    PersonalRecords = gdtAUSENTISMOSc.Select(xstr)

                    xCont = PersonalRecords.Length

                    ' Only Total receives the count. Cap1 keeps its prior value, which the
                    ' captured branch above copies to Total whenever the concept is captured.
                    xCON("DIASC").Total = xCont

                End If




            End If

            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DIASC	DIAS DE PERMISO CON SUELDO


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rest days as rows of tipo 'D' in gdtAUSENTISMOSc, writing Total only, with no cap and
    ''' no part in DAUS.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCON As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO



        Dim PersonalRecords As DataRow()
        Dim xCont As Integer
        Dim xstr As String
        Dim xFecha1 As Date
        Dim xFecha2 As Date


        Try

            xTRABAJADOR = mTRABAJADOR
            xCON = mCONCEPTOS
            xPERIODO = mPERIODO

            xCont = 0


            If xCON("DDESC").Capturado = True Then
                xCON("DDESC").Total = xCON("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFecha1 = xPERIODO.FechaCorteInicial
                        xFecha2 = xPERIODO.FechaCorteFinal
                    Else
                        xFecha1 = xPERIODO.FechaInicial
                        xFecha2 = xPERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves its start forward, so rest days
                    ' before that date are not counted.
                    If xTRABAJADOR.FechaUltimoMov >= xFecha1 And xTRABAJADOR.FechaUltimoMov <= xFecha2 Then xFecha1 = xTRABAJADOR.FechaUltimoMov
                    ' Only rows of tipo 'D' in the absence table are selected, with both date
                    ' bounds included.
                    xstr = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(xFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(xFecha2, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='D')"

                    PersonalRecords = gdtAUSENTISMOSc.Select(xstr)
                    xCont = PersonalRecords.Length


                    ' Without a cap, a long window can yield more than 6 rest days even in "S"
                    ' periods.
                    xCON("DDESC").Total = xCont
                End If
            End If


            '------------------------------------------------------------------------------------------------------------------------
            'CONCEPTO: DDESC	DIAS DE DESCANSO

        Catch ex As Exception
            ' Errors are reported and swallowed like the other methods, so DDESC keeps its earlier
            ' Total if the lookup fails.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

#End Region

End Class
