' Turns a worker's attendance records into day counts for a payroll period, and from those counts
' derives payable days and a social-provision amount. Each counting method filters one global
' DataTable with DataTable.Select by worker key, date window and type letter, then writes the row
' count into a concept of the shared CONCEPTOS collection, which is keyed by concept code. When
' that concept is flagged Capturado, its Cap1 value is used instead of a count. The absence-total
' and payable-days methods only read totals that the counters have already written, so the
' counters must run first, and the social-provision method in turn reads the DNOM total. Every
' method returns Nothing and reports failures in a message box, keeping whatever concepts it had
' already updated; Option Strict Off lets the Integer, Double and Boolean mixing below compile.
Option Strict Off
Option Explicit On

Imports LORVAVEX.SIAPS.VB6.Factory
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_TIEMPO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.MOD_LICENCIA
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.SIAPS.VB6
Imports LORVAVEX.SIAPS.System.Data
Imports LORVAVEX.SIAPS.System.Windows.Forms
Imports LORVAVEX.SIAPS


Partial Public Class CLS_CRYSTAL_SFO_028 : Implements I_FORMULARIO
    ''' <summary>
    ''' Counts incapacity days with classification T from gdtINCAPACIDADES into DIAST, writing both
    ''' Cap1 and Total so later steps that read either see the same count. When PagoVigencia is
    ''' anything other than "NO", nothing is written and DIAST keeps its earlier values.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            ' When DIAST is flagged Capturado its Cap1 wins: Total takes that value and the method
            ' ends without querying.
            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date
                ' Mode "A" counts within the period's cut-off dates; any other value uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                ' If the worker's last movement date falls inside the window, counting starts
                ' there and earlier days are ignored; for example, a window of 01/03 to 15/03 with
                ' a last movement on 10/03 becomes 10/03 to 15/03. A movement date outside the
                ' window leaves the window unchanged.
                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                ' Filter expression for DataTable.Select: single quotes in the worker key are
                ' doubled so the key stays one string literal, dates are written day/month/year,
                ' and both bounds are inclusive.
                stSQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(FECHA>='" & Format(F1, "dd/MM/yyyy") & "' and FECHA<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='I') and " & _
                        "(clasificacion = 'T')"
                ' Select returns an array of matching rows; no match gives an empty array and
                ' therefore zero days.
                Filas = gdtINCAPACIDADES.Select(stSQL)
                ' Each matching row adds one day, whatever its date.
                nDIAS = Filas.Length
                ' Categories whose first letter is "S" are capped at 6 days; for example, 8
                ' matching rows become 6.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And nDIAS > 6 Then
                    nDIAS = 6
                End If

                ' Categories starting with "Q" are capped at 15 only for workers whose
                ' CategoriaFactor is "C" and only when PagoConfianza is on; otherwise the raw
                ' count stands. And does not short-circuit, so all three conditions are evaluated.
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And
                    gPARAMS02.PagoConfianza = True Then
                    If nDIAS > 15 Then nDIAS = 15
                End If
                CONCEPTOS("DIAST").Cap1 = nDIAS
                CONCEPTOS("DIAST").Total = nDIAS

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts the same way as the incapacity method, but over gdtFALTAS with its own column names
    ''' (cve146 for the worker key, fha194 for the date) and type 'O'. The window follows
    ''' TipoCorteAusentismo rather than TipoCorteIncapacidades.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='O')"

                Filas = gdtFALTAS.Select(stSQL)
                nDIAS = Filas.Length
                ' Here the cap depends on payroll type, not period category: a trimmed type key of
                ' "1" limits the count to 6, and other types are uncapped.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDIAS > 6 Then
                    nDIAS = 6
                End If

                CONCEPTOS("DIASO").Cap1 = nDIAS
                CONCEPTOS("DIASO").Total = nDIAS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS exactly as the DIASO method does, including the 6-day cap
    ''' for payroll type "1", and stores the count in both Cap1 and Total of DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='P')"

                Filas = gdtFALTAS.Select(stSQL)
                nDIAS = Filas.Length
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDIAS > 6 Then
                    nDIAS = 6
                End If

                CONCEPTOS("DIASP").Cap1 = nDIAS
                CONCEPTOS("DIASP").Total = nDIAS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS into DIASR, with the same window, the same 6-day cap for
    ''' payroll type "1" and the same Capturado override as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='R')"

                Filas = gdtFALTAS.Select(stSQL)
                nDIAS = Filas.Length
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDIAS > 6 Then
                    nDIAS = 6
                End If

                CONCEPTOS("DIASR").Cap1 = nDIAS
                CONCEPTOS("DIASR").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts type 'S' rows in gdtFALTAS into DIASS, following the same window, cap and override
    ''' rules as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='S')"

                Filas = gdtFALTAS.Select(stSQL)
                nDIAS = Filas.Length
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDIAS > 6 Then
                    nDIAS = 6
                End If

                CONCEPTOS("DIASS").Cap1 = nDIAS
                CONCEPTOS("DIASS").Total = nDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sums the five absence counters DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, separately
    ''' for Cap1 and Total, so those concepts must already hold this period's values. There is no
    ''' Capturado check, so any captured DAUS is overwritten whenever PagoVigencia is "NO". Example:
    ''' totals of 1, 0, 2, 0 and 1 give a DAUS total of 4.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            Dim stSQL As String
            Dim Filas() As DataRow

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 +
                                         CONCEPTOS("DIASO").Cap1 +
                                         CONCEPTOS("DIASP").Cap1 +
                                         CONCEPTOS("DIASR").Cap1 +
                                         CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total +
                                         CONCEPTOS("DIASO").Total +
                                         CONCEPTOS("DIASP").Total +
                                         CONCEPTOS("DIASR").Total +
                                         CONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts type 'C' rows of gdtAUSENTISMOSc with no cap and writes only Total, leaving Cap1 as
    ''' it was; c_DNOM_DiasDeNomina subtracts this total together with the vacation days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='C')"

                Filas = gdtAUSENTISMOSc.Select(stSQL)
                nDIAS = Filas.Length
                CONCEPTOS("DIASC").Total = nDIAS

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts type 'D' rows of gdtAUSENTISMOSc into DDESC's Total, uncapped, leaving Cap1
    ''' untouched; a captured DDESC skips the query.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='D')"

                Filas = gdtAUSENTISMOSc.Select(stSQL)
                nDIAS = Filas.Length
                CONCEPTOS("DDESC").Total = nDIAS

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try


        Return Nothing
    End Function

    ''' <summary>
    ''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX's Total, uncapped, leaving Cap1
    ''' untouched.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim stSQL As String
                Dim Filas() As DataRow
                Dim F1, F2 As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    F1 = PERIODO.FechaCorteInicial
                    F2 = PERIODO.FechaCorteFinal
                Else
                    F1 = PERIODO.FechaInicial
                    F2 = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                    F1 = TRABAJADOR.FechaUltimoMov
                End If

                stSQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='X')"

                Filas = gdtAUSENTISMOSc.Select(stSQL)
                nDIAS = Filas.Length
                CONCEPTOS("DIASX").Total = nDIAS

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts vacation rows (CLAVE_AUSENTISMO 'V') in gdtVACACIONES into DVAC's Total. Unlike the
    ''' other counters, it runs whatever PagoVigencia is, and its window follows
    ''' TipoCorteVacaciones. c_DIAS_DiasVacaciones also writes DVAC's Total, so whichever of the two
    ''' runs later sets the value that c_DNOM_DiasDeNomina reads.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim nDIAS As Integer = 0

            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            Dim stSQL As String
            Dim Filas() As DataRow
            Dim F1, F2 As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                F1 = PERIODO.FechaCorteInicial
                F2 = PERIODO.FechaCorteFinal
            Else
                F1 = PERIODO.FechaInicial
                F2 = PERIODO.FechaFinal
            End If

            If TRABAJADOR.FechaUltimoMov >= F1 And TRABAJADOR.FechaUltimoMov <= F2 Then
                F1 = TRABAJADOR.FechaUltimoMov
            End If

            stSQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                    "(FECHA>='" & Format(F1, "dd/MM/yyyy") & "' and FECHA<='" & Format(F2, "dd/MM/yyyy") & "') and " & _
                    "(CLAVE_AUSENTISMO ='V')"

            Filas = gdtVACACIONES.Select(stSQL)
            nDIAS = Filas.Length
            CONCEPTOS("DVAC").Total = nDIAS

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try


        Return Nothing
    End Function

    ''' <summary>
    ''' Derives payable days into DNOM. Precedence is a captured DNOM first, then a captured DVIG,
    ''' then a calculation chosen by PagoVigencia. The calculation reads the totals of DVAC, SEPD
    ''' and the absence counters, so those must be set beforehand.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DVAC As Double = 0
        Dim DOTROS As Double = 0
        Dim DNOM As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM is also copied into DVIG's Total, so the two stay equal.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else

                ' A captured DVIG supplies DNOM from its Total, not from its Cap1.
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    ' With PagoVigencia "SI", only vacation days come off worked days and absences
                    ' are not subtracted. DVAC and DOTROS are still zero at the next step, so it
                    ' only adds SEPD. Example: 15 worked days, DVAC 3 and SEPD 1 give 13.
                    If gPARAMS02.PagoVigencia = "SI" Then

                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        DNOM = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = DNOM - (DVAC + DOTROS) + CONCEPTOS("SEPD").Total
                    Else

                        ' Worked days plus SEPD, minus vacation days plus paid-permission days.
                        ' Example: 15 worked, SEPD 0, DVAC 2 and DIASC 1 give 12 before absences
                        ' are taken off.
                        DNOM = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        DVAC = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total

                        DOTROS = CONCEPTOS("DIASF").Total +
                        CONCEPTOS("DINCAP").Total +
                        CONCEPTOS("DIASM").Total +
                        CONCEPTOS("DIAST").Total +
                        CONCEPTOS("DIASO").Total +
                        CONCEPTOS("DIASP").Total +
                        CONCEPTOS("DIASR").Total +
                        CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = DNOM - DVAC

                        ' Clamps the intermediate result so that vacation days cannot drive it
                        ' below zero before absences are subtracted.
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                        ' Copies each counter's Total into Cap1 so both fields agree before DAUS
                        ' is rebuilt; this includes DIASF, DINCAP and DIASM, whose values are
                        ' computed outside these methods.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' DAUS here covers eight counters, including DINCAP and DIASM, and
                        ' replaces whatever c_DAUS_DiasDeAusentismos had written from five.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 +
                                                 CONCEPTOS("DIASM").Cap1 +
                                                 CONCEPTOS("DIAST").Cap1 +
                                                 CONCEPTOS("DIASF").Cap1 +
                                                 CONCEPTOS("DIASO").Cap1 +
                                                 CONCEPTOS("DIASP").Cap1 +
                                                 CONCEPTOS("DIASR").Cap1 +
                                                 CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total +
                                                 CONCEPTOS("DIASM").Total +
                                                 CONCEPTOS("DIAST").Total +
                                                 CONCEPTOS("DIASF").Total +
                                                 CONCEPTOS("DIASO").Total +
                                                 CONCEPTOS("DIASP").Total +
                                                 CONCEPTOS("DIASR").Total +
                                                 CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total +
                                                 CONCEPTOS("DINCAP").Total +
                                                 CONCEPTOS("DIASM").Total +
                                                 CONCEPTOS("DIAST").Total +
                                                 CONCEPTOS("DIASO").Total +
                                                 CONCEPTOS("DIASP").Total +
                                                 CONCEPTOS("DIASR").Total +
                                                 CONCEPTOS("DIASS").Total

                        ' Absences come off after the vacation step; continuing the example, 12
                        ' minus a DAUS of 4 leaves 8 payable days.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' This final clamp applies to every branch, including a negative captured value, but
            ' it touches only DNOM; DVIG keeps whatever was copied into it.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            ' The worker key is included so the message shows which worker's calculation failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds up social-provision perceptions into concept 49 and copies the sum to EX49. It also
    ''' derives a day count from DNOM and DPEND, and a daily base chosen by concept 49's AplicaUma
    ''' flag.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim nMontoDiario As Double
        Dim nMontoCalculo As Double
        Dim nSalarioOp As Double
        Dim nDias As Integer
        Dim nTotalPrevSoc As Double
        Dim oConcepNom As CLS_CONCEPTO
        Dim sConcepto As String

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The sum of two Double totals is narrowed implicitly to Integer, which rounds half to
            ' even; for example, 12.5 becomes 12.
            nDias = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ' "SI" selects the UMA daily value and any other flag selects the minimum wage; IIf
            ' evaluates both arguments either way.
            nMontoDiario = IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            nSalarioOp = nMontoDiario * nDias
            ' Drops the fraction; for example, a daily amount of 100.5 over 15 days gives 1507.5,
            ' which becomes 1507.
            nSalarioOp = Decimal.Truncate(nSalarioOp)

            ' Adds the Total of every perception ("P") concept whose key, followed by a comma,
            ' is a whole entry of ConceptosPrevisionSocial. Each key in that list, including
            ' the last, must therefore end with a comma. Example: the list "12,15," with
            ' concept 12 at 100 and concept 15 at 50 adds 150.
            For Each oConcepNom In mCONCEPTOS
                sConcepto = oConcepNom.Clave.Trim + ","
                ' Spaces are stripped from the list and a comma is put in front of both the list
                ' and the key, so only whole entries match. For example, "12, 15," becomes
                ' ",12,15," and key 1 searches for ",1,", which is absent. Any nonzero InStr
                ' position counts as true.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & sConcepto) And
                    oConcepNom.TipoConcepto.Trim = "P" Then
                    ' Adds onto concept 49's existing Total instead of resetting it, so the result
                    ' includes whatever 49 held before the loop.
                    CONCEPTOS("49").Total += oConcepNom.Total
                End If
            Next

            ' EX49 receives the whole summed amount of concept 49.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Sets DVAC's Total from a captured Cap1 or from the worker's DiasVacaciones. A captured Cap1
    ''' of zero, or an uncaptured DiasVacaciones of zero or less, leaves the existing Total as it
    ''' was, such as a count written by c_DVAC_DiasDeVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mDIAS As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nDIAS As Integer = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("DVAC").Capturado Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                mDIAS = TRABAJADOR.DiasVacaciones
                If mDIAS > 0 Then CONCEPTOS("DVAC").Total = mDIAS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

        Return Nothing
    End Function

End Class
