' Computes day-count payroll concepts for one worker in one period by counting rows in shared
' in-memory tables. The tables are gdtINCAPACIDADES, gdtFALTAS and gdtAUSENTISMOSc, and rows are
' matched by worker key, a date window and a one-letter type code. Most methods first honour a
' manually captured value and skip the query when one exists. The date window comes from either
' the period's cut dates or its normal dates, as chosen by global parameters in gPARAMS02, and it
' starts at the worker's last movement date when that date falls inside the window. Results are
' written into the concept collection rather than returned, and c_DAUS only sums concepts, so
' DIASF, DIASO, DIASP, DIASR and DIASS must already be filled before it runs.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

#Region "Formulario c_DIASM_DiasIncapacidadMaternidad (Dias Incapacidad por Maternidad)"
    ''' <summary>
    ''' Counts the worker's maternity incapacity rows (type 'M') in gdtINCAPACIDADES within the
    ''' period window and stores the count in both Cap1 and Total of DIASM. Each matching row counts
    ''' as one day.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de incapacidad por maternidad
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            ' Stays 0 unless the query runs. When PagoVigencia is not "NO", nothing at all is
            ' written, so DIASM keeps whatever Cap1 and Total it already had.
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured concept wins: Total is copied from the captured Cap1 and the table is
                ' never queried. A captured 0 therefore yields 0 even when incapacity rows exist.
                If .Item("DIASM").Capturado = True Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                    Exit Function
                End If

                ' The whole count is gated on PagoVigencia being exactly "NO". Any other value,
                ' including different casing, leaves the concept untouched.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut dates (FechaCorteInicial/FechaCorteFinal). Any
                    ' other value of TipoCorteIncapacidades falls back to FechaInicial/FechaFinal.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    ' Moves the window start up to the last movement date only when that date lies
                    ' inside the window. For example, with a window of 01/03 to 15/03 and a
                    ' movement on 10/03, counting covers 10/03 to 15/03. A movement on 20/02 or
                    ' 20/03 leaves the window unchanged.
                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' DataTable.Select filter. Single quotes in the worker key are doubled so they
                    ' cannot close the string literal. Dates are formatted dd/MM/yyyy, and both
                    ' bounds are inclusive. Two rows on the same date count as two days.
                    mSQL = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (FECHA>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and FECHA<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='M')"
                    ' Select returns an empty array when nothing matches, so numero becomes 0
                    ' rather than failing.
                    filas = gdtINCAPACIDADES.Select(mSQL)
                    numero = filas.Length

                    ' Caps the count at 6 only for payroll type "1" after trimming. For example, 8
                    ' matching rows give 6, while 4 give 4. All other payroll types keep the raw
                    ' row count.
                    If trabajador.ClaveTipoNomina.Trim = "1" And numero > 6 Then numero = 6 'Para aquellos con contrato

                    ' Both fields are set so that later readers of either Cap1 or Total see the
                    ' same computed count.
                    .Item("DIASM").Cap1 = numero
                    .Item("DIASM").Total = numero
                End If
            End With
        Catch ex As Exception
            ' The error is shown to the user and swallowed. The caller continues with whatever
            ' values the concept held when the exception occurred.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIAST_DiasIncapacidadRT (Dias Incapacidad por Riesgo de Trabajo)"
    ''' <summary>
    ''' Same procedure as the maternity count, but it matches type 'T' rows in gdtINCAPACIDADES and
    ''' writes DIAST. It uses the same captured-value override, the same TipoCorteIncapacidades
    ''' window choice and the same 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula Los dias de Incapacidad por Riesgo de Trabajo
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DIAST bypasses the query, and its Cap1 becomes the Total unchanged.
                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The incapacity cut type, not the absence cut type, decides between cut dates
                    ' and period dates here.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    ' Worked example: with period dates 16/04 to 30/04 and a last movement on
                    ' 22/04, only rows dated 22/04 through 30/04 are counted.
                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' Only the type letter differs from the maternity filter, so both counts read
                    ' the same table and date window.
                    mSQL = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (FECHA>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and FECHA<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='T')"
                    filas = gdtINCAPACIDADES.Select(mSQL)
                    numero = filas.Length

                    ' With 7 type 'T' rows, payroll type "1" reports 6 and any other payroll type
                    ' reports 7.
                    If trabajador.ClaveTipoNomina.Trim = "1" And numero > 6 Then numero = 6 'Para aquellos con contrato

                    ' Cap1 and Total are kept equal, so c_DAUS-style sums give the same result
                    ' from either field.
                    .Item("DIAST").Cap1 = numero
                    .Item("DIAST").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIASO_DiasPermisoSolidario (Dias de Permiso Solidario)"
    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS for the worker and writes the count to Cap1 and Total of
    ''' DIASO. The gdtFALTAS filter uses the columns cve146 (worker key) and fha194 (date) instead
    ''' of CLAVE_TRABAJADOR/FECHA.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO _
                                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de permiso o retardos
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DIASO is copied to Total, and the method returns before any date or
                ' table work.
                If .Item("DIASO").Capturado = True Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Absence-type concepts read TipoCorteAusentismo, so their window can differ
                    ' from the incapacity window for the same period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    ' The window start is the later of the chosen start date and a last movement
                    ' date that lies inside the window. A movement after the window end does not
                    ' shift it.
                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' The key is trimmed and quote-escaped, and the date bounds are inclusive in
                    ' dd/MM/yyyy form. Only rows with tipo exactly 'O' are counted.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='O')"
                    filas = gdtFALTAS.Select(mSQL)
                    numero = filas.Length

                    ' For payroll type "1", 9 rows become 6. Counts of 6 or fewer pass through.
                    If trabajador.ClaveTipoNomina.Trim = "1" And numero > 6 Then numero = 6 'Para aquellos con contrato

                    ' DIASO feeds the c_DAUS sum through both Cap1 and Total, so both are filled
                    ' here.
                    .Item("DIASO").Cap1 = numero
                    .Item("DIASO").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIASP_DiasPermisoSinSueldo (Dias de Permiso Sin Sueldo)"
    ''' <summary>
    ''' Same counting as DIASO against gdtFALTAS, but for type 'P' rows, and it writes DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO _
                                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de permiso o retardos
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DIASP short-circuits the count, and its Total mirrors the captured
                ' Cap1.
                If .Item("DIASP").Capturado = True Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" uses the cut dates and anything else uses the period dates. For example,
                    ' with cut dates 10/05 to 24/05, a type 'P' row on 25/05 is not counted.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' The filter is identical to the other gdtFALTAS counts except for tipo = 'P'.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='P')"
                    filas = gdtFALTAS.Select(mSQL)
                    numero = filas.Length

                    ' Applies the same 6-day ceiling for payroll type "1" as the other gdtFALTAS
                    ' counts.
                    If trabajador.ClaveTipoNomina.Trim = "1" And numero > 6 Then numero = 6 'Para aquellos con contrato

                    ' Both fields hold the count, and c_DAUS later adds them into DAUS.
                    .Item("DIASP").Cap1 = numero
                    .Item("DIASP").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIASR_DiasRetardo (Dias de Retardo)"
    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS for the worker within the absence window and stores the
    ''' result in DIASR. One row counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de permiso o retardos
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DIASR bypasses the table, and Total takes the captured Cap1.
                If .Item("DIASR").Capturado = True Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Chooses the window by TipoCorteAusentismo, like the other gdtFALTAS counts.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    ' With a window of 01/06 to 15/06 and a last movement on 01/06, the start
                    ' stays 01/06, because the comparison includes the boundary.
                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' Matches only tipo 'R' rows for this worker between the inclusive bounds.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='R')"
                    filas = gdtFALTAS.Select(mSQL)
                    numero = filas.Length

                    ' Payroll type "1" is capped at 6 here as well. Twelve rows of this type would
                    ' still report 6.
                    If trabajador.ClaveTipoNomina.Trim = "1" And numero > 6 Then numero = 6 'Para aquellos con contrato

                    .Item("DIASR").Cap1 = numero
                    .Item("DIASR").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIASS_DiasSuspendido (Dias de Suspension)"
    ''' <summary>
    ''' Counts type 'S' rows in gdtFALTAS within the absence window and writes the count to both
    ''' fields of DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de suspendidos
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DIASS is used as is, and no query is made.
                If .Item("DIASS").Capturado = True Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses cut dates only when TipoCorteAusentismo is "A".
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    ' Only a last movement date inside the window can raise its start date. Dates
                    ' before or after the window leave it unchanged.
                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' The filter has the same shape as the other gdtFALTAS counts, with tipo =
                    ' 'S'.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='S')"
                    filas = gdtFALTAS.Select(mSQL)
                    numero = filas.Length

                    ' Payroll type "1" never reports more than 6 suspension days from this count.
                    If trabajador.ClaveTipoNomina.Trim = "1" And numero > 6 Then numero = 6 'Para aquellos con contrato

                    .Item("DIASS").Cap1 = numero
                    .Item("DIASS").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DAUS_DiasDeAusentismos (Dias de Ausentismos)"
    ''' <summary>
    ''' Fills DAUS by summing five concepts already present in the collection: DIASF, DIASO, DIASP,
    ''' DIASR and DIASS. No table is read, so those concepts must be computed or captured before
    ''' this runs. A DAUS Capturado flag is not consulted.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de ausentismo
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' The sums are written only when PagoVigencia is "NO". Otherwise DAUS keeps its
                ' prior values.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' Cap1 and Total are summed separately. For example, DIASF 1, DIASO 0, DIASP
                    ' 2, DIASR 1 and DIASS 0 give a DAUS of 4. The 6-day caps apply to each
                    ' summand, not to this total.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 _
                             + .Item("DIASO").Cap1 _
                             + .Item("DIASP").Cap1 _
                             + .Item("DIASR").Cap1 _
                             + .Item("DIASS").Cap1

                    ' Computed concepts above set Total equal to Cap1, and captured ones copy Cap1
                    ' to Total. So the two sums agree for those four concepts, and any difference
                    ' can come only from DIASF.
                    .Item("DAUS").Total = .Item("DIASF").Total _
                            + .Item("DIASO").Total _
                            + .Item("DIASP").Total _
                            + .Item("DIASR").Total _
                            + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            ' On failure, DAUS may hold a Cap1 sum without a matching Total sum.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIASC_DiasPermisoConSueldo (Dias de Permisos con Sueldo)"
    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc within the absence window and writes only Total of
    ''' DIASC. Unlike the gdtFALTAS counts, no 6-day cap applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO _
                                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de permiso con sueldo
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DIASC still takes precedence: Total becomes the captured Cap1, and
                ' the query is skipped.
                If .Item("DIASC").Capturado = True Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses TipoCorteAusentismo to choose between cut dates and period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' Same column names and inclusive date bounds as the gdtFALTAS filters,
                    ' applied to gdtAUSENTISMOSc with tipo = 'C'.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='C')"
                    filas = gdtAUSENTISMOSc.Select(mSQL)
                    numero = filas.Length

                    ' Only Total is written, so Cap1 keeps its previous value. Eight matching rows
                    ' set Total to 8 regardless of payroll type.
                    .Item("DIASC").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DDESC_DiasDeDescanso (Dias de Descanso)"
    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc for the worker and writes the count to Total of
    ''' DDESC. There is no payroll-type cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de Descanso
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' A captured DDESC is taken from Cap1, and no count is made.
                If .Item("DDESC").Capturado = True Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The window is chosen exactly as for the other absence concepts.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' Matches only tipo 'D' rows dated between the inclusive bounds.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='D')"
                    filas = gdtAUSENTISMOSc.Select(mSQL)
                    numero = filas.Length

                    ' Cap1 is left untouched, and only Total reflects the counted rows.
                    .Item("DDESC").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DIASX_DiasDescansoXVacaciones (Dias de Descanso por Vacaciones)"
    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc and stores the count in Total of DIASX. A captured
    ''' value overrides it, and no cap is applied.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                , ByVal mPERIODO As CLS_PERIODO _
                                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de Descanso por vacaciones
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' When DIASX was captured, its Cap1 becomes the Total, and the table is not read.
                If .Item("DIASX").Capturado = True Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" in TipoCorteAusentismo selects the cut dates, and otherwise the period
                    ' dates are used.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finicial = periodo.FechaCorteInicial
                        ffinal = periodo.FechaCorteFinal
                    Else
                        finicial = periodo.FechaInicial
                        ffinal = periodo.FechaFinal
                    End If

                    If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                        finicial = trabajador.FechaUltimoMov
                    End If

                    ' Only tipo 'X' rows for this worker within the inclusive dd/MM/yyyy bounds
                    ' are counted.
                    mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                    & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                    & "') and (tipo ='X')"
                    filas = gdtAUSENTISMOSc.Select(mSQL)
                    numero = filas.Length

                    ' Total holds the raw row count, for example 3 rows give 3, while Cap1 keeps
                    ' its previous value.
                    .Item("DIASX").Total = numero
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulario c_DVAC_DiasDeVacaciones (Dias de Vacaciones)"
    ''' <summary>
    ''' Counts type 'V' rows in gdtAUSENTISMOSc and writes the count to Total of DVAC. Unlike the
    ''' other counts, it has neither a captured-value check nor a PagoVigencia gate, so it
    ''' recomputes Total on every successful call.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '.: Descripción :.:
        ' Calcula los dias de vacaciones
        '.: Código :.:
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numero As Integer = 0
            Dim filas() As DataRow
            Dim mSQL As String
            Dim finicial, ffinal As Date

            With concepto
                ' The window depends on TipoCorteVacaciones, a separate parameter from the absence
                ' and incapacity cut types.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    finicial = periodo.FechaCorteInicial
                    ffinal = periodo.FechaCorteFinal
                Else
                    finicial = periodo.FechaInicial
                    ffinal = periodo.FechaFinal
                End If

                ' For example, with cut dates 01/07 to 15/07 and a last movement on 05/07,
                ' vacation rows dated 05/07 to 15/07 are counted.
                If trabajador.FechaUltimoMov >= finicial And trabajador.FechaUltimoMov <= ffinal Then
                    finicial = trabajador.FechaUltimoMov
                End If

                ' Matches tipo 'V' rows for the trimmed, quote-escaped worker key between the
                ' inclusive bounds.
                mSQL = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") _
                & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") _
                & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") _
                & "') and (tipo ='V')"
                filas = gdtAUSENTISMOSc.Select(mSQL)
                numero = filas.Length

                ' Overwrites Total with the row count even when the concept had been captured, and
                ' Cap1 is left unchanged.
                .Item("DVAC").Total = numero
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

End Class
