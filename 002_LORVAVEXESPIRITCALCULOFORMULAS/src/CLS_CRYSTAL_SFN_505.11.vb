' Payroll concept calculators for one worker and one period, each reading and writing entries of
' the concept collection by short code (DIAST, DNOM, 49 and so on) through their Capturado, Cap1
' and Total fields. Most day counters follow one pattern: a captured value wins; otherwise, when
' gPARAMS02.PagoVigencia is "NO", a date window is taken from the period, narrowed to the worker's
' last movement date, and matching rows of a shared global DataTable are counted as days. c_DAUS
' and c_DNOM then combine those counters, and c_49 reads DNOM, so the counters must run before
' them for their totals to be current. Results travel only through the collection, as the
' functions return no value, and any exception is shown in a message box while values already
' written stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ASISTENCIA
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_LOGISTICA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

#Region "conceptos calculados"
    ''' <summary>
    ''' Counts incapacity rows classified 'T' in gdtINCAPACIDADES for the worker inside the window
    ''' and writes the count to both Cap1 and Total of DIAST; a captured DIAST instead copies Cap1
    ''' into Total.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            ' A captured value overrides the lookup and is taken as entered, with no cap applied.
            If XCONC("DIAST").Capturado = True Then
                XCONC("DIAST").Total = XCONC("DIAST").Cap1
            Else
                ' The lookup runs only when PagoVigencia is "NO"; with any other value nothing is
                ' written and DIAST keeps the Total it already held, which matches c_DNOM not
                ' subtracting absences on its "SI" path.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    ' TipoCorteIncapacidades "A" selects the period's cut dates; any other value
                    ' uses its FechaInicial and FechaFinal.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    ' Both bounds are inclusive. Example: window 01/05 to 15/05 with
                    ' FechaUltimoMov 10/05 becomes 10/05 to 15/05, so rows before the last
                    ' movement are ignored; a movement date outside the window leaves it
                    ' unchanged. VB And evaluates both comparisons.
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If

                    ' Dates are written into the filter as dd/MM/yyyy text and the worker key is
                    ' trimmed; each matching row counts as one day, so two rows for the same date
                    ' count twice.
                    SQL = "(CLAVE_TRABAJADOR='" & X.Clave.Trim & "') and (FECHA>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    rowsAUS = gdtINCAPACIDADES.Select(SQL)
                    DIAS = rowsAUS.Length
                    ' The first character of the period category drives the caps: "S" limits the
                    ' count to 6, so 8 matching rows become 6.
                    If Mid(P.Categoria, 1, 1) = "S" And DIAS > 6 Then
                        DIAS = 6
                    End If


                    ' "Q" periods cap at 15 only when the worker's CategoriaFactor is "C" and
                    ' PagoConfianza is set; 17 rows then become 15, otherwise the full count
                    ' stands.
                    If Mid(P.Categoria, 1, 1) = "Q" And X.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DIAS > 15 Then
                        DIAS = 15
                    End If

                    ' Cap1 is filled as well as Total so sums built over Cap1 see the computed
                    ' count.
                    XCONC("DIAST").Cap1 = DIAS
                    XCONC("DIAST").Total = DIAS
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so DIAST keeps whatever was written before the
            ' failure and the run goes on to the next concept.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as the DIAST count but against gdtFALTAS with tipo 'O', using TipoCorteAusentismo
    ''' for the window, with the result written to DIASO Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DIASO").Capturado = True Then
                XCONC("DIASO").Total = XCONC("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If

                    ' gdtFALTAS holds the worker key in cve146 and the date in fha194; every
                    ' matching row adds one day.
                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                    rowsAUS = gdtFALTAS.Select(SQL)
                    DIAS = rowsAUS.Length
                    ' Workers whose trimmed ClaveTipoNomina is "1" are capped at 6 days, so 7 rows
                    ' give 6; other payroll types keep the raw count.
                    If X.ClaveTipoNomina.Trim = "1" And DIAS > 6 Then
                        DIAS = 6
                    End If

                    XCONC("DIASO").Cap1 = DIAS
                    XCONC("DIASO").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSolidario except that it counts gdtFALTAS rows with tipo 'P' into
    ''' DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DIASP").Capturado = True Then
                XCONC("DIASP").Total = XCONC("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If


                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                    rowsAUS = gdtFALTAS.Select(SQL)
                    DIAS = rowsAUS.Length
                    If X.ClaveTipoNomina.Trim = "1" And DIAS > 6 Then
                        DIAS = 6
                    End If

                    XCONC("DIASP").Cap1 = DIAS
                    XCONC("DIASP").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSolidario except that it counts tipo 'R' rows into DIASR, each
    ''' row adding one to the count like a day.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DIASR").Capturado = True Then
                XCONC("DIASR").Total = XCONC("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If


                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                    rowsAUS = gdtFALTAS.Select(SQL)
                    DIAS = rowsAUS.Length
                    If X.ClaveTipoNomina.Trim = "1" And DIAS > 6 Then
                        DIAS = 6
                    End If

                    XCONC("DIASR").Cap1 = DIAS
                    XCONC("DIASR").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSolidario except that it counts tipo 'S' rows into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DIASS").Capturado = True Then
                XCONC("DIASS").Total = XCONC("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If


                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                    rowsAUS = gdtFALTAS.Select(SQL)
                    DIAS = rowsAUS.Length
                    If X.ClaveTipoNomina.Trim = "1" And DIAS > 6 Then
                        DIAS = 6
                    End If

                    XCONC("DIASS").Cap1 = DIAS
                    XCONC("DIASS").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, Cap1 into Cap1 and Total into Total. It
    ''' does no lookup and has no captured branch, so it is only current after those counters have
    ''' run; totals 1, 0, 2, 0, 1 give DAUS 4.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Xtra As CLS_TRABAJADORc
        Dim XCONC As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim DIAS As Integer
        Try
            Xtra = mTRABAJADOR
            XCONC = mCONCEPTOS
            P = mPERIODO
            DIAS = 0
            ' With PagoVigencia other than "NO", DAUS is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FECHAINICIAL As Date
                Dim FECHAFINAL As Date
                Dim SQL As String
                Dim rowsAUS() As System.Data.DataRow
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINICIAL = P.FechaCorteInicial
                    FECHAFINAL = P.FechaCorteFinal
                Else
                    FECHAINICIAL = P.FechaInicial
                    FECHAFINAL = P.FechaFinal
                End If
                If Xtra.FechaUltimoMov >= FECHAINICIAL And Xtra.FechaUltimoMov <= FECHAFINAL Then
                    FECHAINICIAL = Xtra.FechaUltimoMov
                End If
                ' DINCAP, DIASM and DIAST are not in this sum; c_DNOM, on its non-captured "NO"
                ' path, rebuilds DAUS with them included and overwrites this result.
                XCONC("DAUS").Cap1 = XCONC("DIASF").Cap1 + XCONC("DIASO").Cap1 + XCONC("DIASP").Cap1 + XCONC("DIASR").Cap1 + XCONC("DIASS").Cap1
                XCONC("DAUS").Total = XCONC("DIASF").Total + XCONC("DIASO").Total + XCONC("DIASP").Total + XCONC("DIASR").Total + XCONC("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc for the window into DIASC. Only Total is written and
    ''' no cap applies, so a non-captured DIASC keeps its previous Cap1.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DIASC").Capturado = True Then
                XCONC("DIASC").Total = XCONC("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If


                    ' gdtAUSENTISMOSc uses the same cve146 and fha194 columns as gdtFALTAS; each
                    ' matching row is one day.
                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                    rowsAUS = gdtAUSENTISMOSc.Select(SQL)
                    DIAS = rowsAUS.Length
                    XCONC("DIASC").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASC_DiasPermisoConSueldo but counts tipo 'D' rows into DDESC.Total, uncapped.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DDESC").Capturado = True Then
                XCONC("DDESC").Total = XCONC("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If

                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If


                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                    rowsAUS = gdtAUSENTISMOSc.Select(SQL)
                    DIAS = rowsAUS.Length
                    XCONC("DDESC").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASC_DiasPermisoConSueldo but counts tipo 'X' rows into DIASX.Total, uncapped.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DIASX").Capturado = True Then
                XCONC("DIASX").Total = XCONC("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim rowsAUS() As System.Data.DataRow
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHAINICIAL = P.FechaCorteInicial
                        FECHAFINAL = P.FechaCorteFinal
                    Else
                        FECHAINICIAL = P.FechaInicial
                        FECHAFINAL = P.FechaFinal
                    End If
                    If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                        FECHAINICIAL = X.FechaUltimoMov
                    End If


                    SQL = "(cve146='" & X.Clave.Trim & "') and (fha194>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                    rowsAUS = gdtAUSENTISMOSc.Select(SQL)
                    DIAS = rowsAUS.Length

                    XCONC("DIASX").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' into DVAC.Total. It has no PagoVigencia
    ''' check, so it runs in both payment modes, and it takes its window from TipoCorteVacaciones.
    ''' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever runs last sets the value c_DNOM
    ''' subtracts.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If XCONC("DVAC").Capturado = True Then
                XCONC("DVAC").Total = XCONC("DVAC").Cap1
            Else
                Dim SQL As String
                Dim rowsAUS() As System.Data.DataRow
                Dim FECHAINICIAL As Date
                Dim FECHAFINAL As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FECHAINICIAL = P.FechaCorteInicial
                    FECHAFINAL = P.FechaCorteFinal
                Else
                    FECHAINICIAL = P.FechaInicial
                    FECHAFINAL = P.FechaFinal
                End If
                If X.FechaUltimoMov >= FECHAINICIAL And X.FechaUltimoMov <= FECHAFINAL Then
                    FECHAINICIAL = X.FechaUltimoMov
                End If

                ' Keyed on CLAVE_TRABAJADOR and FECHA like the incapacity lookup; three vacation
                ' rows dated inside the window give DVAC 3.
                SQL = "(CLAVE_TRABAJADOR='" & X.Clave.Trim & "') and (FECHA>='" & Format(FECHAINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHAFINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                rowsAUS = gdtVACACIONES.Select(SQL)
                DIAS = rowsAUS.Length
                XCONC("DVAC").Total = DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days DNOM from worked days minus vacations and absences, reading DVAC,
    ''' DIASC, SEPD and eight absence counters, so those must be computed first. A captured DNOM
    ''' wins and is mirrored into DVIG; otherwise a captured DVIG is copied into DNOM. The result
    ''' never ends below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim XCONC As CLS_COLLECTION_CONCEPTOS

        ' These start at zero and stay zero on the "SI" path, which makes that path's subtraction
        ' of them change nothing.
        Dim DIASVACACIONES As Double = 0.0
        Dim DIASFALTAS As Double = 0.0
        Dim DIASTRABAJA As Double = 0.0
        Try
            X = mTRABAJADOR
            P = mPERIODO
            XCONC = mCONCEPTOS
            If XCONC("DNOM").Capturado = True Then
                XCONC("DNOM").Total = XCONC("DNOM").Cap1
                ' DVIG.Total is overwritten from DNOM.Cap1 so both concepts carry the same days
                ' when DNOM is entered by hand.
                XCONC("DVIG").Total = XCONC("DNOM").Cap1
            Else
                If XCONC("DVIG").Capturado = True Then
                    ' DVIG.Total, not its Cap1, is copied, so DNOM takes whatever Total DVIG holds
                    ' at this point.
                    XCONC("DNOM").Total = XCONC("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' On the "SI" path absences are not subtracted: DNOM = DiasTrabajados -
                        ' DVAC + SEPD, so 15 worked, 2 vacation and SEPD 1 give 14.
                        XCONC("DNOM").Total = X.DiasTrabajados - XCONC("DVAC").Total
                        DIASTRABAJA = XCONC("DNOM").Total
                        XCONC("DNOM").Total = DIASTRABAJA - (DIASVACACIONES + DIASFALTAS) + XCONC("SEPD").Total
                    Else
                        ' SEPD is added to the worked days before anything is subtracted, and the
                        ' vacation figure includes DIASC.
                        DIASTRABAJA = X.DiasTrabajados + XCONC("SEPD").Total
                        DIASVACACIONES = XCONC("DVAC").Total + XCONC("DIASC").Total
                        DIASFALTAS = XCONC("DIASF").Total + XCONC("DINCAP").Total + XCONC("DIASM").Total + XCONC("DIAST").Total + XCONC("DIASO").Total + XCONC("DIASP").Total + XCONC("DIASR").Total + XCONC("DIASS").Total

                        XCONC("DNOM").Total = DIASTRABAJA - DIASVACACIONES

                        ' This first floor applies before absences are subtracted, so a negative
                        ' result after the DAUS subtraction is caught only by the final check.
                        If XCONC("DNOM").Total < 0 Then
                            XCONC("DNOM").Total = 0
                        End If
                        ' Each absence concept's Cap1 is overwritten with its Total so the Cap1
                        ' sum for DAUS below matches the Total sum.
                        XCONC("DIASF").Cap1 = XCONC("DIASF").Total
                        XCONC("DINCAP").Cap1 = XCONC("DINCAP").Total
                        XCONC("DIASM").Cap1 = XCONC("DIASM").Total
                        XCONC("DIAST").Cap1 = XCONC("DIAST").Total
                        XCONC("DIASO").Cap1 = XCONC("DIASO").Total
                        XCONC("DIASP").Cap1 = XCONC("DIASP").Total
                        XCONC("DIASR").Cap1 = XCONC("DIASR").Total
                        XCONC("DIASS").Cap1 = XCONC("DIASS").Total


                        ' DAUS is rebuilt from all eight absence concepts, replacing the narrower
                        ' sum c_DAUS writes.
                        XCONC("DAUS").Cap1 = XCONC("DINCAP").Cap1 + XCONC("DIASM").Cap1 + XCONC("DIAST").Cap1 + XCONC("DIASF").Cap1 + XCONC("DIASO").Cap1 + XCONC("DIASP").Cap1 + XCONC("DIASR").Cap1 + XCONC("DIASS").Cap1
                        XCONC("DAUS").Total = XCONC("DINCAP").Total + XCONC("DIASM").Total + XCONC("DIAST").Total + XCONC("DIASF").Total + XCONC("DIASO").Total + XCONC("DIASP").Total + XCONC("DIASR").Total + XCONC("DIASS").Total
                        'SACAR LA SUMA PARA EL 96	Suma días de incapacidad y Vacaciones:()
                        XCONC("DAUS").Total = XCONC("DIASF").Total + XCONC("DINCAP").Total + XCONC("DIASM").Total + XCONC("DIAST").Total + XCONC("DIASO").Total + XCONC("DIASP").Total + XCONC("DIASR").Total + XCONC("DIASS").Total

                        ' Example: 15 worked, SEPD 0, DVAC 2 and DIASC 1 give 12; with DIASF 2 and
                        ' DIAST 1, others 0, DAUS is 3 and DNOM becomes 9. With 4 worked and the
                        ' same values, 4 - 3 = 1, then 1 - 3 = -2, which the next check raises to
                        ' 0.
                        XCONC("DNOM").Total = XCONC("DNOM").Total - XCONC("DAUS").Total
                    End If
                End If
            End If
            ' The floor applies on every path, captured ones included, so a negative Cap1 or DVIG
            ' total also ends as 0.
            If XCONC("DNOM").Total < 0 Then XCONC("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & X.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "Conceptos Capturados"

    ''' <summary>
    ''' Adds to concept 49 the totals of every perception concept (TipoConcepto "P") listed in
    ''' gPARAMS02.ConceptosPrevisionSocial, then copies the result to EX49. It reads DNOM and DPEND,
    ''' so c_DNOM_DiasDeNomina must run first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim C As CLS_CONCEPTO
            Dim DIAS As Integer

            Dim FACTOR As Double
            Dim PREVISION_SOCIAL_MES As Double

            DIAS = XCONC("DNOM").Total + XCONC("DPEND").Total
            ' AplicaUma "SI" on concept 49 selects the daily UMA; any other value uses
            ' SalarioMinimoDf.
            FACTOR = IIf(XCONC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            PREVISION_SOCIAL_MES = FACTOR * DIAS

            PREVISION_SOCIAL_MES = Decimal.Truncate(PREVISION_SOCIAL_MES)

            ' 49.Total is not reset before the loop, so the value it holds on entry is part of the
            ' sum and a second call adds the listed totals again.
            For Each C In mCONCEPTOS
                Dim clave As String = C.Clave.Trim & ","
                ' Spaces are stripped from the list and a comma is put before it, and the key gets
                ' a trailing comma, so only whole entries match: list "1, 2, 5," becomes
                ' ",1,2,5,", where key 2 looks for ",2," and matches while key 12 looks for ",12,"
                ' and does not. InStr gives a nonzero position on a match.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & clave) And C.TipoConcepto.Trim = "P") Then
                    XCONC("49").Total += C.Total
                End If
            Next

            ' EX49 mirrors the full 49 total after accumulation.
            XCONC("EX49").Total = XCONC("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulas Capturadas"
    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 when it is nonzero, or, when DVAC is not captured, from
    ''' the worker's DiasVacaciones when that is positive. A captured zero or a non-positive
    ''' DiasVacaciones leaves DVAC.Total unchanged, so a count written by c_DVAC_DiasDeVacaciones
    ''' survives.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DIAS As Integer = 0
        Dim Dvacaciones As Integer
        Try
            Dim X As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim XCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If XCONC("DVAC").Capturado = True Then
                ' The empty branch treats a captured zero as no entry rather than as zero days.
                If XCONC("DVAC").Cap1 = 0 Then
                Else
                    XCONC("DVAC").Total = XCONC("DVAC").Cap1
                End If
            Else
                ' DiasVacaciones of 3 sets DVAC.Total to 3; 0 or less writes nothing.
                Dvacaciones = X.DiasVacaciones
                If Dvacaciones > 0 Then
                    XCONC("DVAC").Total = Dvacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
