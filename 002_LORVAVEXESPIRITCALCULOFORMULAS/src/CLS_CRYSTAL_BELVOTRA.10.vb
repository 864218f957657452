' Computes a worker's day-count concepts for one payroll period: absence days by type, rest and
' vacation days, payroll days and a social-provision sum, each stored in the Cap1 and Total fields
' of a concept looked up by key in the concept collection. Most counters read the global settings
' in gPARAMS02 and count matching rows in the global tables gdtFALTAS, gdtAUSENTISMOSc or
' gdtVACACIONES over a date window taken from the period and the worker's last movement date.
' Later methods read what earlier ones wrote: c_DAUS sums DIASF, DIASO, DIASP, DIASR and DIASS;
' c_DNOM reads DVAC, DIASC, SEPD and the absence totals; c_49 reads the Totals of other concepts.
' So the counters must run before the methods that combine them. Errors are caught and shown in a
' message box, and the concept values written up to that point are kept.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_BELVOTRA : Implements I_FORMULARIO

    ''' <summary>
    ''' Gets the DIASO days by counting rows of type 'O' in gdtFALTAS for the worker inside the date
    ''' window, capped at 6 for payroll type "1". The function value is never set; the result lives
    ''' only in the concept. When the concept is not captured and PagoVigencia is anything other
    ''' than "NO", nothing is written and the concept keeps its earlier values.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            ' A captured value always wins: Cap1 is copied to Total and the table is not read.
            If COLCON("DIASO").Capturado Then
                With COLCON("DIASO")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                ' Only the exact string "A" selects the cut-off dates; any other value, including
                ' lower-case "a", falls back to the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                ' Narrows the window for a worker whose last movement falls inside it, e.g. window
                ' 01/03 to 15/03 and last movement 10/03 counts only records from 10/03 to 15/03.
                ' A movement date outside the window leaves it unchanged.
                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                ' Both bounds are inclusive. The worker key is trimmed before it is placed in the
                ' filter.
                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='O')"
                Dim DR() As DataRow = gdtFALTAS.Select(sel)
                ' Each matching row counts as one day, so two rows with the same date count as
                ' two.
                TOTREG = DR.Length

                '///Dias Maximos para Contrato por Honorarios por TERMINO SIMPLE///
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And TOTREG > 6 Then TOTREG = 6


                ' By this point the count is already capped, e.g. 8 rows for payroll type "1" are
                ' stored as 6. Both Cap1 and Total are set so that c_DAUS and c_DNOM see the same
                ' number.
                COLCON("DIASO").Cap1 = TOTREG
                COLCON("DIASO").Total = TOTREG
            End If
        Catch ex As Exception
            ' Execution continues after the message, so the concept may hold values from before
            ' the failure.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow as c_DIASO_DiasPermisoSolidario, but counts gdtFALTAS rows of type 'P'
    ''' into DIASP, with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DIASP").Capturado Then
                With COLCON("DIASP")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                ' The filter differs from the DIASO one only in the type letter 'P'.
                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='P')"
                Dim DR() As DataRow = gdtFALTAS.Select(sel)
                TOTREG = DR.Length

                '///Dias Maximos para Contrato por Honorarios por TERMINO SIMPLE///
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And TOTREG > 6 Then TOTREG = 6

                ' Cap1 is written as well as Total, so the later sums in c_DAUS and c_DNOM take
                ' the counted value.
                COLCON("DIASP").Cap1 = TOTREG
                COLCON("DIASP").Total = TOTREG
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as the other absence counters, counting gdtFALTAS rows of type 'R'
    ''' into DIASR, capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DIASR").Capturado Then
                With COLCON("DIASR")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='R')"
                Dim DR() As DataRow = gdtFALTAS.Select(sel)
                TOTREG = DR.Length

                '///Dias Maximos para Contrato por Honorarios por TERMINO SIMPLE///
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And TOTREG > 6 Then TOTREG = 6

                ' Cap1 and Total receive the same capped count.
                COLCON("DIASR").Cap1 = TOTREG
                COLCON("DIASR").Total = TOTREG
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as the other absence counters, counting gdtFALTAS rows of type 'S'
    ''' into DIASS, capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DIASS").Capturado Then
                With COLCON("DIASS")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='S')"
                Dim DR() As DataRow = gdtFALTAS.Select(sel)
                TOTREG = DR.Length

                '///Dias Maximos para Contrato por Honorarios por TERMINO SIMPLE///
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And TOTREG > 6 Then TOTREG = 6

                ' Cap1 and Total receive the same capped count.
                COLCON("DIASS").Cap1 = TOTREG
                COLCON("DIASS").Total = TOTREG
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the five absence concepts into DAUS, field by field. It never checks Capturado, so a
    ''' captured DAUS is overwritten whenever PagoVigencia is "NO". It must run after DIASF, DIASO,
    ''' DIASP, DIASR and DIASS have been filled. In that same "NO" case, c_DNOM later rewrites DAUS
    ''' with a wider sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov
                ' Cap1 and Total are summed separately, e.g. DIASF 1, DIASO 2, DIASP 0, DIASR 1
                ' and DIASS 0 give 4 in each field when the two fields agree per concept.
                COLCON("DAUS").Cap1 = COLCON("DIASF").Cap1 + COLCON("DIASO").Cap1 + _
                                      COLCON("DIASP").Cap1 + COLCON("DIASR").Cap1 + COLCON("DIASS").Cap1
                COLCON("DAUS").Total = COLCON("DIASF").Total + COLCON("DIASO").Total + _
                                       COLCON("DIASP").Total + COLCON("DIASR").Total + COLCON("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'C' from gdtAUSENTISMOSc rather than gdtFALTAS. No cap of 6 applies, and
    ''' only Total is written, so Cap1 keeps whatever it held before.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DIASC").Capturado Then
                With COLCON("DIASC")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='C')"
                ' gdtAUSENTISMOSc is filtered with the same column names as gdtFALTAS.
                Dim DR() As DataRow = gdtAUSENTISMOSc.Select(sel)
                TOTREG = DR.Length

                ' c_DNOM subtracts this Total from payroll days together with DVAC.
                COLCON("DIASC").Total = TOTREG
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'D' from gdtAUSENTISMOSc into DDESC.Total for the same window rules.
    ''' There is no cap, and Cap1 is left untouched.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DDESC").Capturado Then
                With COLCON("DDESC")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='D')"
                ' Each matching row adds one rest day.
                Dim DR() As DataRow = gdtAUSENTISMOSc.Select(sel)
                TOTREG = DR.Length

                COLCON("DDESC").Total = TOTREG

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'X' from gdtAUSENTISMOSc into DIASX.Total. The window, capture and
    ''' PagoVigencia rules match the other counters, and there is no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DIASX").Capturado Then
                With COLCON("DIASX")
                    .Total = .Cap1
                End With

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                Dim sel As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='X')"
                ' Each matching row adds one day.
                Dim DR() As DataRow = gdtAUSENTISMOSc.Select(sel)
                TOTREG = DR.Length

                COLCON("DIASX").Total = TOTREG
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows of type 'V' for the worker in gdtVACACIONES into DVAC.Total. Unlike the
    ''' absence counters, it runs regardless of PagoVigencia, and it takes its window rule from
    ''' TipoCorteVacaciones. c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever runs later
    ''' decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TOTREG As Integer = 0
            Dim fIni As Date
            Dim fFin As Date

            If COLCON("DVAC").Capturado Then
                With COLCON("DVAC")
                    .Total = .Cap1
                End With
            Else
                ' The cut-off choice for vacations is set independently of the one for absences.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fIni = PERIODO.FechaCorteInicial : fFin = PERIODO.FechaCorteFinal
                Else
                    fIni = PERIODO.FechaInicial : fFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= fIni And TRABAJADOR.FechaUltimoMov <= fFin Then fIni = TRABAJADOR.FechaUltimoMov

                ' gdtVACACIONES uses its own column names, CLAVE_TRABAJADOR, FECHA and
                ' CLAVE_AUSENTISMO, for the same worker, date range and type test.
                Dim sel As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " & _
                                   "(FECHA>='" & Format(fIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fFin, "dd/MM/yyyy") & "') and " & _
                                   "(CLAVE_AUSENTISMO ='V')"
                Dim DR() As DataRow = gdtVACACIONES.Select(sel)
                TOTREG = DR.Length

                ' A worker with no matching rows gets 0, which overwrites any earlier Total.
                COLCON("DVAC").Total = TOTREG
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DNOM.Total, the payable days, in one of four ways, in priority order: captured DNOM,
    ''' captured DVIG, PagoVigencia "SI", or otherwise the full deduction path. In every path a
    ''' negative result ends as 0. The deduction path also rewrites Cap1 of the absence concepts and
    ''' rewrites DAUS, so it must run after all the day counters.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object

        Dim DVAC As Double = 0.0
        Dim DINC As Double = 0.0
        Dim DPAG As Double = 0.0
        Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLCON = mCONCEPTOS
            ' A captured DNOM also overrides DVIG.Total with the same number.
            If COLCON("DNOM").Capturado Then
                COLCON("DNOM").Total = COLCON("DNOM").Cap1
                COLCON("DVIG").Total = COLCON("DNOM").Cap1
            Else
                ' If DNOM is not captured but DVIG is, DNOM takes DVIG's Total as it stands.
                If COLCON("DVIG").Capturado Then
                    COLCON("DNOM").Total = COLCON("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In this branch the locals DVAC and DINC are still 0, so the result is
                        ' DiasTrabajados minus DVAC.Total plus SEPD.Total, e.g. 15 - 3 + 1 = 13.
                        ' Absences are not deducted.
                        COLCON("DNOM").Total = TRABAJADOR.DiasTrabajados - COLCON("DVAC").Total
                        DPAG = COLCON("DNOM").Total
                        COLCON("DNOM").Total = DPAG - (DVAC + DINC) + COLCON("SEPD").Total
                    Else
                        ' Pending days in SEPD are added before any deduction.
                        DPAG = TRABAJADOR.DiasTrabajados + COLCON("SEPD").Total

                        ' Vacation days and paid-permit days are deducted together, e.g. 15 worked
                        ' days with DVAC 3 and DIASC 1 leaves 11.
                        DVAC = COLCON("DVAC").Total + COLCON("DIASC").Total
                        DINC = COLCON("DIASF").Total + COLCON("DINCAP").Total + COLCON("DIASM").Total + COLCON("DIAST").Total + COLCON("DIASO").Total + COLCON("DIASP").Total + COLCON("DIASR").Total + COLCON("DIASS").Total
                        COLCON("DNOM").Total = DPAG - DVAC

                        ' This clamp happens before absences are subtracted, e.g. 2 - 5 becomes 0
                        ' and not -3.
                        If COLCON("DNOM").Total < 0 Then COLCON("DNOM").Total = 0

                        ' From here on, the Cap1 of each absence concept is overwritten with its
                        ' Total, so both fields agree whatever was captured.
                        COLCON("DIASF").Cap1 = COLCON("DIASF").Total
                        COLCON("DINCAP").Cap1 = COLCON("DINCAP").Total
                        COLCON("DIASM").Cap1 = COLCON("DIASM").Total
                        COLCON("DIAST").Cap1 = COLCON("DIAST").Total
                        COLCON("DIASO").Cap1 = COLCON("DIASO").Total
                        COLCON("DIASP").Cap1 = COLCON("DIASP").Total
                        COLCON("DIASR").Cap1 = COLCON("DIASR").Total
                        COLCON("DIASS").Cap1 = COLCON("DIASS").Total
                        ' DAUS now also includes DINCAP, DIASM and DIAST, unlike the five-concept
                        ' sum in c_DAUS.
                        COLCON("DAUS").Cap1 = COLCON("DINCAP").Cap1 + COLCON("DIASM").Cap1 + COLCON("DIAST").Cap1 + COLCON("DIASF").Cap1 + COLCON("DIASO").Cap1 + COLCON("DIASP").Cap1 + COLCON("DIASR").Cap1 + COLCON("DIASS").Cap1
                        COLCON("DAUS").Total = COLCON("DINCAP").Total + COLCON("DIASM").Total + COLCON("DIAST").Total + COLCON("DIASF").Total + COLCON("DIASO").Total + COLCON("DIASP").Total + COLCON("DIASR").Total + COLCON("DIASS").Total
                        COLCON("DAUS").Total = COLCON("DIASF").Total + COLCON("DINCAP").Total + COLCON("DIASM").Total + COLCON("DIAST").Total + COLCON("DIASO").Total + COLCON("DIASP").Total + COLCON("DIASR").Total + COLCON("DIASS").Total
                        ' Continuing the example, 11 days minus DAUS of 3 (DIASF 1, DIASO 2)
                        ' leaves 8. If absences exceed the remainder, the clamp below returns 0.
                        COLCON("DNOM").Total = COLCON("DNOM").Total - COLCON("DAUS").Total
                    End If
                End If
            End If
            ' This also clamps captured or copied values, so a negative captured Cap1 ends as 0 in
            ' DNOM.Total, while DVIG.Total keeps the negative number.
            If COLCON("DNOM").Total < 0 Then COLCON("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds to concept "49" the Total of every perception concept whose key appears in the
    ''' PrevisionSocial key list, then copies the result into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Dim tmpce As LORVAVEX.ESPIRIT.CLS_CONCEPTO
        Dim LCON As String
        Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim pc As Object, i As Integer
        Dim DNOMINA As Integer
        Dim TOTALPRESTACIONES As Double, DOBLE_SALARIO_MIN As Double
        Dim SALARIO_MINIMO As Double
        Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLCON = mCONCEPTOS
            DNOMINA = CInt(COLCON("DNOM").Total + COLCON("DPEND").Total)
            SALARIO_MINIMO = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
            DOBLE_SALARIO_MIN = SALARIO_MINIMO * DNOMINA
            DOBLE_SALARIO_MIN = Convert.ToDouble(Decimal.Truncate(CDec(DOBLE_SALARIO_MIN)))
            ' The loop adds onto whatever Total "49" already holds; nothing in this method resets
            ' it first.
            For Each tmpce In mCONCEPTOS
                ' The key is wrapped in commas and searched in the comma-wrapped list without
                ' spaces, so only a whole key matches, the last one included. Key "9" is not
                ' found inside "49,".
                LCON = "," & tmpce.Clave.Trim & ","
                ' InStr returns the match position, or 0 when there is no match. With Option
                ' Strict Off, the And is bitwise: True becomes -1, so a position such as 3 And -1
                ' gives 3, which is nonzero, while a False type test gives 0. Only the list has
                ' its spaces removed; the type test is an exact, case-sensitive "P".
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", LCON) And tmpce.TipoConcepto.Trim = "P") Then
                    With COLCON("49")
                        .Total = .Total + tmpce.Total
                    End With
                End If
            Next

            ' EX49 mirrors the final sum, e.g. two matching perceptions of 100 and 250 over an
            ' initial 0 give 350 in both.
            COLCON("EX49").Total = COLCON("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones. A zero captured
    ''' Cap1, or a non-positive DiasVacaciones, leaves DVAC.Total as it was, so a value written
    ''' earlier by c_DVAC_DiasDeVacaciones survives in those cases.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim COLCON As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Integer = 0
        Dim TOTCAP As Integer
        Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLCON = mCONCEPTOS
            If COLCON("DVAC").Capturado = True Then
                ' A captured value of 0 is treated as not given and is not copied.
                If COLCON("DVAC").Cap1 <> 0 Then
                    COLCON("DVAC").Total = COLCON("DVAC").Cap1
                End If
            Else
                TOTCAP = TRABAJADOR.DiasVacaciones
                ' Only a positive count replaces the Total, e.g. 5 sets DVAC to 5, while 0 keeps
                ' the prior value.
                If TOTCAP > 0 Then
                    COLCON("DVAC").Total = TOTCAP
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
