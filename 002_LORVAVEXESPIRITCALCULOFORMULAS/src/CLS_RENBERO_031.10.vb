' Computes per-worker day counts for payroll concepts in a period, then combines them into payroll
' days, valid days and a capped social welfare amount, all passed through the Cap1 and Total
' fields of entries in the concept collection rather than through return values. The single-type
' counters filter a shared in-memory DataTable by worker key, a date window and a one-letter type,
' and store the number of matching rows. The aggregate methods read those Totals, so the counters
' must run first, and c_DNOM_DiasDeNomina must run before c_49_PREVISION_SOCIAL_, which reads the
' DNOM Total. Global parameters in gPARAMS02 choose the date window and whether most counters run
' at all. Where a method checks Capturado, a captured concept skips the calculation and takes Cap1
' as its Total, and any exception is shown in a message box, leaving the concepts as far as the
' method had written them.
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_MENSAJES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CRYSTAL

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "C_DIASO_DiasPermisoSolidario"
    ''' <summary>
    ''' Counts the worker's rows of type 'O' in gdtFALTAS inside the period window and stores the
    ''' count in DIASO; the same steps repeat below for types 'P', 'R' and 'S', differing only in
    ''' the letter and the concept written.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            ' A captured value takes priority: Total mirrors Cap1 and no query runs, so a manual
            ' entry is never replaced by the table count.
            If CONCEPTOS.Item("DIASO").Capturado Then
                CONCEPTOS.Item("DIASO").Total = CONCEPTOS.Item("DIASO").Cap1
                Exit Function
            End If

            ' Any PagoVigencia value other than "NO" skips the count entirely, leaving DIASO's
            ' Total and Cap1 as they were before the call.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' "A" selects the period's cut-off dates; any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                ' Only a last-movement date inside the window moves the start forward, so days
                ' before it are not counted; for example, a window of the 1st to the 15th with a
                ' movement on the 10th counts only the 10th to the 15th, while a movement outside
                ' the window changes nothing.
                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                ' Apostrophes in the key are doubled so they cannot end the expression's string
                ' literal early; both bounds are inclusive, and the dates are written as
                ' dd/MM/yyyy text for DataTable.Select to compare against fha194.
                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='O')"
                mRows = gdtFALTAS.Select(mQuery)
                ' Each matching row counts as one day, so two rows on the same date count as two.
                mCuantos = mRows.Length

                ' Only payroll type "1" is capped: 8 matching rows become 6, while 5 stay 5; other
                ' payroll types keep the full count.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                    mCuantos = 6
                End If

                ' Both fields are written so that readers of either one (DAUS reads both) see the
                ' same figure.
                CONCEPTOS.Item("DIASO").Cap1 = mCuantos
                CONCEPTOS.Item("DIASO").Total = mCuantos
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
#End Region

#Region "C_DIASP_DiasPermisoSinSueldo"
    ''' <summary>
    ''' Same counting steps as DIASO, for rows of type 'P' in gdtFALTAS, with the same six-day cap
    ''' for payroll type "1", storing into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DIASP").Capturado Then
                CONCEPTOS.Item("DIASP").Total = CONCEPTOS.Item("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='P')"
                mRows = gdtFALTAS.Select(mQuery)
                mCuantos = mRows.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                    mCuantos = 6
                End If

                CONCEPTOS.Item("DIASP").Cap1 = mCuantos
                CONCEPTOS.Item("DIASP").Total = mCuantos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

#End Region

#Region "c_DIASR_DiasRetardo"
    ''' <summary>
    ''' Same counting steps as DIASO, for rows of type 'R' in gdtFALTAS, storing into DIASR with the
    ''' same cap.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DIASR").Capturado Then
                CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='R')"
                mRows = gdtFALTAS.Select(mQuery)
                mCuantos = mRows.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                    mCuantos = 6
                End If

                CONCEPTOS.Item("DIASR").Cap1 = mCuantos
                CONCEPTOS.Item("DIASR").Total = mCuantos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DIASS_DiasSuspendido"
    ''' <summary>
    ''' Same counting steps as DIASO, for rows of type 'S' in gdtFALTAS, storing into DIASS with the
    ''' same cap.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DIASS").Capturado Then
                CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='S')"
                mRows = gdtFALTAS.Select(mQuery)
                mCuantos = mRows.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                    mCuantos = 6
                End If

                CONCEPTOS.Item("DIASS").Cap1 = mCuantos
                CONCEPTOS.Item("DIASS").Total = mCuantos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DAUS_DiasDeAusentismos"
    ''' <summary>
    ''' Sums the five absence counters into DAUS; it reads their values as they stand, so c_DIASO,
    ''' c_DIASP, c_DIASR, c_DIASS and whatever sets DIASF must run first. It has no Capturado check,
    ''' so it recomputes DAUS on every call.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            ' As with the counters, any PagoVigencia other than "NO" leaves DAUS untouched.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately, so a captured counter contributes its Cap1
                ' to both; for example DIASF 1, DIASO 2, DIASP 0, DIASR 3 and DIASS 0 give 6.
                ' c_DNOM_DiasDeNomina later rewrites DAUS with a wider sum that also adds DINCAP,
                ' DIASM and DIAST.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DIASC_DiasPermisoConSueldo"
    ''' <summary>
    ''' Counts type 'C' rows for the worker in gdtAUSENTISMOSc over the same window rules as the
    ''' absence counters, but with no six-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DIASC").Capturado Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='C')"
                mRows = gdtAUSENTISMOSc.Select(mQuery)
                mCuantos = mRows.Length

                ' Only Total is set here; Cap1 keeps whatever it held before.
                CONCEPTOS.Item("DIASC").Total = mCuantos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DDESC_DiasDeDescanso"
    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc into the DDESC Total, using the same window rules,
    ''' no cap, and Cap1 left unchanged.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DDESC").Capturado Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='D')"
                mRows = gdtAUSENTISMOSc.Select(mQuery)
                mCuantos = mRows.Length

                CONCEPTOS.Item("DDESC").Total = mCuantos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DIASX_DiasDescansoXVacaciones"
    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc into the DIASX Total, using the same window rules,
    ''' no cap, and Cap1 left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = TRABAJADOR.FechaUltimoMov
                End If


                mQuery = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                               "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                               "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                               "(tipo ='X')"
                mRows = gdtAUSENTISMOSc.Select(mQuery)
                mCuantos = mRows.Length

                CONCEPTOS.Item("DIASX").Total = mCuantos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DVAC_DiasDeVacaciones"
    ''' <summary>
    ''' Counts the worker's 'V' rows in gdtVACACIONES into the DVAC Total. Unlike the other counters
    ''' it runs whatever PagoVigencia holds, and its window follows TipoCorteVacaciones rather than
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mQuery As String
            Dim mRows() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mCuantos As Integer = 0

            If CONCEPTOS.Item("DVAC").Capturado Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                Exit Function
            End If

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaInicial = PERIODO.FechaCorteInicial
                mFechaFinal = PERIODO.FechaCorteFinal
            Else
                mFechaInicial = PERIODO.FechaInicial
                mFechaFinal = PERIODO.FechaFinal
            End If

            If TRABAJADOR.FechaUltimoMov >= mFechaInicial And TRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                mFechaInicial = TRABAJADOR.FechaUltimoMov
            End If


            ' This table uses its own column names (CLAVE_TRABAJADOR, FECHA, CLAVE_AUSENTISMO),
            ' but the quoting and inclusive date bounds follow the other counters.
            mQuery = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                           "(FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " &
                           "FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " &
                           "(CLAVE_AUSENTISMO ='V')"
            mRows = gdtVACACIONES.Select(mQuery)
            mCuantos = mRows.Length

            ' c_DIAS_DiasVacaciones also writes the DVAC Total, so whichever of the two runs later
            ' decides the value.
            CONCEPTOS.Item("DVAC").Total = mCuantos

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

#Region "C_DNOM_DiasDeNomina"
    ''' <summary>
    ''' Derives payroll days into the DNOM Total. A captured DNOM wins first, then a captured DVIG,
    ''' then either the valid-days formula or the absence-deducting formula chosen by PagoVigencia,
    ''' and the result is finally floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASVACACIONES As Double = 0
        Dim DIASAUSENTISMO As Double = 0
        Dim DIASAUXILIAR As Double = 0
        Dim DIASTRABAJAEFECTIVO As Double = 0
        Dim DIASNOMINA As Double = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM feeds both DNOM and DVIG Totals, so c_DVIG_DiasTrabajados must not
            ' run after this unless DVIG is itself captured, or it would overwrite that copy.
            If CONCEPTOS.Item("DNOM").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1

            ElseIf CONCEPTOS.Item("DVIG").Capturado Then
                ' This reads the DVIG Total, not its Cap1, so c_DVIG_DiasTrabajados must already
                ' have copied the captured Cap1 into Total.
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' With valid-days payment, vacation days are removed from the days worked; for
                ' example, 15 days worked minus 3 vacation days gives 12.
                CONCEPTOS.Item("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total       ' DIAS DEL PERIODO vs DIAS_RESTAR

                DIASTRABAJAEFECTIVO = CONCEPTOS.Item("DNOM").Total
                ' DIASVACACIONES and DIASAUXILIAR are still 0 in this branch, so this step only
                ' adds the SEPD Total: 12 plus 1 gives 13.
                CONCEPTOS.Item("DNOM").Total = DIASTRABAJAEFECTIVO - (DIASVACACIONES + DIASAUXILIAR) + CONCEPTOS.Item("SEPD").Total

            Else
                ' Days worked plus SEPD form the starting figure; vacation-type days (DVAC and
                ' DIASC) are removed first and the result floored at zero before absences are
                ' deducted.
                DIASNOMINA = TRABAJADOR.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
                ' es lo que pagamos aunque no se encuentre laboral
                ' descansos
                DIASVACACIONES = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                DIASAUSENTISMO = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total +
                                 CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total +
                                 CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                CONCEPTOS.Item("DNOM").Total = DIASNOMINA - DIASVACACIONES
                If CONCEPTOS.Item("DNOM").Total < 0 Then
                    CONCEPTOS.Item("DNOM").Total = 0
                End If

                ' Each absence concept's Cap1 is overwritten with its Total, so Cap1 afterwards
                ' holds the value actually deducted.
                CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total

                CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total

                ' DAUS is rebuilt from eight absence concepts here, replacing the five-term sum
                ' left by c_DAUS_DiasDeAusentismos.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 +
                                              CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total +
                                               CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total +
                                                 CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                ' Worked example: 15 days plus 0 SEPD, minus DVAC 2 and DIASC 1, gives 12; with
                ' DIASF 1 and DIASO 2, DAUS is 3 and DNOM becomes 9.
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total
            End If

            ' This floor applies to every branch, including a captured DNOM; a negative Cap1
            ' becomes 0 in DNOM while the DVIG copy keeps the negative value.
            If CONCEPTOS.Item("DNOM").Total < 0 Then
                CONCEPTOS.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region


#Region "C_49_PREVISION_SOCIAL_"
    ''' <summary>
    ''' Adds the Totals of the configured perception concepts into concept 49, then adds to EX49 the
    ''' part of 49 that does not exceed a daily reference amount times the days computed from DNOM
    ''' and DPEND.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mUMA As Double
            Dim mUMAtemporal As Double
            Dim mDIASCALCULO As Integer
            Dim MCONCEPTOSPREVISIONSOCIAL As Object = ","
            Dim mMinimoPrevision As Double

            ' CInt rounds half to even, so 12.5 days becomes 12 and 13.5 becomes 14.
            mDIASCALCULO = CInt(CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total)
            ' Only an AplicaUma of exactly "SI" selects UMA_Diario; any other value, including
            ' blank, uses SalarioMinimoDf.
            If Not CONCEPTOS.Item("49").AplicaUma = "SI" Then
                mUMA = gPARAMS02.SalarioMinimoDf
            Else
                mUMA = gPARAMS02.UMA_Diario
            End If

            ' The limit is cut to whole units, not rounded: a daily amount of 100.75 over 13 days
            ' gives 1309.75, which becomes 1309.
            mMinimoPrevision = mUMA * mDIASCALCULO
            mMinimoPrevision = Math.Truncate(CDec(mMinimoPrevision))

            Dim mIMSS As String
            For Each reg As CLS_CONCEPTO In mCONCEPTOS
                ' The surrounding commas mean a key matches only where the configured list holds
                ' that key text as a whole entry, so "4" matches neither "49," nor "14,". Blanks
                ' in the list are dropped first.
                mIMSS = "," & reg.Clave.Trim & ","
                ' InStr returns the match position and the Boolean comparison converts to -1 or 0,
                ' so the bitwise And is nonzero only when the key is found and the concept type is
                ' "P". A comma is prefixed to the list but none is appended, so an entry matches
                ' only where a comma follows it in the configured list.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), mIMSS) And reg.TipoConcepto.Trim = "P") <> 0 Then
                    ' Totals are added onto 49's current Total, which is not reset here, so
                    ' calling this twice in one run doubles the sum.
                    CONCEPTOS.Item("49").Total += reg.Total
                End If
            Next

            ' EX49 likewise accumulates: it gains the 49 total, including any amount 49 held
            ' before this call, up to the UMA times payroll days limit.
            CONCEPTOS.Item("EX49").Total += If(CONCEPTOS.Item("49").Total > mMinimoPrevision, mMinimoPrevision, CONCEPTOS.Item("49").Total)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "C_DIAS_DiasVacaciones"
    ''' <summary>
    ''' Sets the DVAC Total from the worker's vacation days, unless DVAC is captured; mANUALES,
    ''' mSALDOS and mTIEMPoEXTRA are accepted to match a wider calling signature.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mCUANTOS As Integer
        Dim mCuantos_Ya_Pagados As Integer = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVAC").Capturado Then
                ' A captured Cap1 of zero leaves the existing Total in place, yet the method still
                ' exits without reading the worker's vacation days.
                If Not CONCEPTOS.Item("DVAC").Cap1 = 0 Then
                    CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                End If
                Exit Function
            End If

            mCUANTOS = TRABAJADOR.DiasVacaciones
            ' Zero or negative vacation days leave the DVAC Total as set earlier, for example by
            ' the gdtVACACIONES count in c_DVAC_DiasDeVacaciones.
            If mCUANTOS > 0 Then
                CONCEPTOS.Item("DVAC").Total = mCUANTOS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "C_DVIG_DiasTrabajados"
    ''' <summary>
    ''' Derives valid days into the DVIG Total as days worked minus rest-type days, with a reset for
    ''' 'Q'-category periods and a floor at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASDESCANSO As Double = 0
        Dim DiasAusencia As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
                Exit Function
            End If

            ' Rest-type days (DVAC, DIASC, DPXP) are subtracted; absence days are only summed for
            ' the comparison below and never subtracted here.
            DIASDESCANSO = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total
            DiasAusencia = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

            ' For example, 15 days worked with DVAC 2, DIASC 0 and DPXP 0 gives 13.
            CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - DIASDESCANSO

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Mid takes the first character of the category, so any period category starting
                ' with "Q" qualifies; there, absences of 16 against 15 days worked reset DVIG to
                ' the full 15 instead of 13.
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And DiasAusencia > TRABAJADOR.DiasTrabajados Then
                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados
                End If
            End If

            ' A rest-day sum above the days worked, say 17 against 15, would give -2, which is
            ' raised to 0.
            If CONCEPTOS.Item("DVIG").Total < 0 Then
                CONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region


End Class
