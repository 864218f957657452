' Computes the day-count concepts for one worker in one payroll period and writes them into
' entries of a concept collection, looked up by code such as "DIAST" or "DNOM". Each counting
' method works the same way. If the entry is marked Capturado, its Cap1 value is copied to Total.
' Otherwise it picks a date window: the period's cut-off dates when the matching gPARAMS02
' TipoCorte setting is "A", or the period's own dates if not. It moves the window start up to the
' worker's last movement date when that date falls inside the window, then counts matching rows in
' a global DataTable. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina only add up entries that
' are already stored, so their results depend on the counting methods having run first on the same
' collection. In every method, an exception is shown in a message box and then swallowed, so any
' values written before the failure stay in the collection.
Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the rows in gdtINCAPACIDADES for this worker where tipo is 'I' and clasificacion is
    ''' 'T', and stores the count in both Cap1 and Total of the "DIAST" entry. When the entry is not
    ''' captured and gPARAMS02.PagoVigencia is anything other than "NO", the entry is left
    ''' untouched.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAST As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            DIAST = mCONCEPTOS
            Dim Periodo = mPERIODO

            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' A captured value takes precedence, and no table lookup is done. Total simply mirrors
            ' the value that was keyed in.
            If DIAST("DIAST").Capturado Then 'DIAS TOTALES INCAPACIDAD O PERMISO CON SUELDO.
                DIAST("DIAST").Total = DIAST("DIAST").Cap1
            Else

                ' Only the exact string "NO" enables counting. Any other value skips the whole
                ' block.
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' This is the only method here that takes its window choice from
                    ' TipoCorteIncapacidades. The other absence counters read TipoCorteAusentismo,
                    ' and vacations read TipoCorteVacaciones.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' Both bounds are inclusive. For example, with a window of 01/03 to 15/03 and
                    ' a FechaUltimoMov of 10/03, counting runs from 10/03 to 15/03. A movement
                    ' date outside the window leaves the window unchanged.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' Builds a DataTable.Select filter expression. The worker key is trimmed so
                    ' that padded keys still match, and both dates are written as quoted
                    ' dd/MM/yyyy text.
                    Strs = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    DRs = gdtINCAPACIDADES.Select(Strs)
                    ' Each matching row adds one to the count, so zero matches produce 0.
                    lNUM_REG = DRs.Length

                    ' For ClaveTipoNomina "1" the count is capped at 6, so for example 8 rows
                    ' become 6. Other payroll types keep the full count.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And lNUM_REG > 6 Then
                        lNUM_REG = 6
                    End If

                    ' Cap1 is set as well as Total because c_DAUS_DiasDeAusentismos sums the Cap1
                    ' values.
                    DIAST("DIAST").Cap1 = lNUM_REG
                    DIAST("DIAST").Total = lNUM_REG

                End If

            End If

        Catch ex As Exception
            ' The message is prefixed with the method name so the user can tell which concept
            ' failed. Execution continues with the collection in whatever state it had reached.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as c_DIAST_DiasIncapacidadRT, but counts rows in gdtFALTAS with tipo
    ''' 'O', filters on the columns cve146 and fha194, and chooses the window with
    ''' TipoCorteAusentismo. The result goes into Cap1 and Total of "DIASO".
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DIASO As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            DIASO = mCONCEPTOS
            Dim Periodo = mPERIODO

            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' When the entry is captured, the typed-in Cap1 becomes Total and the table is not
            ' read.
            If DIASO("DIASO").Capturado Then 'DIAS DE PERMISO SOLIDARIO.
                DIASO("DIASO").Total = DIASO("DIASO").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' "A" selects the cut-off dates. Any other value uses the period's own start
                    ' and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' A last movement date inside the window becomes the new start, so days before
                    ' it are not counted.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' Same filter shape as the other gdtFALTAS counters. Only the tipo letter
                    ' differs.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='O')"
                    DRs = gdtFALTAS.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' Same cap of 6 for ClaveTipoNomina "1". For example, 7 rows become 6.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And lNUM_REG > 6 Then
                        lNUM_REG = 6
                    End If

                    ' Cap1 and Total are both written so that c_DAUS_DiasDeAusentismos sees the
                    ' computed count.
                    DIASO("DIASO").Cap1 = lNUM_REG
                    DIASO("DIASO").Total = lNUM_REG

                End If

            End If

        Catch ex As Exception
            ' Errors are reported and swallowed, and the method returns without a value.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure over gdtFALTAS with tipo 'P', writing Cap1 and Total of "DIASP".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DIASP As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            DIASP = mCONCEPTOS
            Dim Periodo = mPERIODO

            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' A captured Cap1 is used as the total unchanged.
            If DIASP("DIASP").Capturado Then 'DIAS DE PERMISO SIN SUELDO.
                DIASP("DIASP").Total = DIASP("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' The window choice comes from TipoCorteAusentismo, like the other gdtFALTAS
                    ' counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' This inclusive check narrows the window start to the worker's last movement
                    ' date.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' Only the tipo letter 'P' separates this count from the other gdtFALTAS
                    ' counts.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='P')"
                    DRs = gdtFALTAS.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' With ClaveTipoNomina "1", 9 rows would be stored as 6.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And lNUM_REG > 6 Then
                        lNUM_REG = 6
                    End If

                    ' Cap1 and Total both receive the count.
                    DIASP("DIASP").Cap1 = lNUM_REG
                    DIASP("DIASP").Total = lNUM_REG
                End If
            End If

        Catch ex As Exception
            ' Any exception ends the calculation for this entry after the message is shown.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure over gdtFALTAS with tipo 'R', storing the count in Cap1 and Total of "DIASR".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASR As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            DIASR = mCONCEPTOS
            Dim Periodo = mPERIODO
            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' A captured entry keeps its typed value, which is copied into Total.
            If DIASR("DIASR").Capturado Then 'DIAS DE RETARDO.
                DIASR("DIASR").Total = DIASR("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Cut-off dates are used only when TipoCorteAusentismo is "A".
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' Days before a last movement that lies inside the window are excluded.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' Rows are matched on the trimmed worker key, the inclusive date range and
                    ' tipo 'R'.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='R')"
                    DRs = gdtFALTAS.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' The count is capped at 6 only for ClaveTipoNomina "1".
                    If Trabajador.ClaveTipoNomina.Trim = "1" And lNUM_REG > 6 Then
                        lNUM_REG = 6
                    End If

                    ' Writing Cap1 as well lets the sums that read Cap1 include this count.
                    DIASR("DIASR").Cap1 = lNUM_REG
                    DIASR("DIASR").Total = lNUM_REG

                End If
            End If

        Catch ex As Exception
            ' The message names this method, and the exception is swallowed.
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure over gdtFALTAS with tipo 'S', storing the count in Cap1 and Total of "DIASS".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASS As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            DIASS = mCONCEPTOS
            Dim Periodo = mPERIODO

            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' A captured value bypasses the table count.
            If DIASS("DIASS").Capturado Then 'DIAS DE SUSPENDIDO.
                DIASS("DIASS").Total = DIASS("DIASS").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' "A" selects FechaCorteInicial and FechaCorteFinal. Anything else selects
                    ' FechaInicial and FechaFinal.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' For example, with a window of 16/03 to 31/03 and a last movement on 20/03,
                    ' only rows from 20/03 onward are counted.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' The filter differs from the other gdtFALTAS counters only in tipo 'S'.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='S')"
                    DRs = gdtFALTAS.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' For ClaveTipoNomina "1", counts above 6 are reduced to 6.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And lNUM_REG > 6 Then
                        lNUM_REG = 6
                    End If

                    ' Both Cap1 and Total hold the count after this point.
                    DIASS("DIASS").Cap1 = lNUM_REG
                    DIASS("DIASS").Total = lNUM_REG

                End If

            End If

        Catch ex As Exception
            ' The error is shown and swallowed, leaving "DIASS" as it stood when the exception
            ' occurred.
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds together five absence entries that are already stored and writes the sums into "DAUS".
    ''' It has no Capturado check, so whenever PagoVigencia is "NO" it overwrites "DAUS" even if
    ''' that entry was keyed in.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DAUS As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            DAUS = mCONCEPTOS
            Dim Periodo = mPERIODO
            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' With any PagoVigencia value other than "NO", "DAUS" keeps its previous values.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                    lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                Else
                    lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                    lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                End If

                If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                    lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. For example, Cap1 values of 1, 0, 2, 0 and
                ' 1 give 4. The result reflects only what the five counters had stored before this
                ' call.
                DAUS("DAUS").Cap1 = DAUS("DIASF").Cap1 + DAUS("DIASO").Cap1 + DAUS("DIASP").Cap1 _
                                                   + DAUS("DIASR").Cap1 + DAUS("DIASS").Cap1

                ' Total is summed from the entries' Total fields, which equal their Cap1 values
                ' when the counters computed them or copied captured values.
                DAUS("DAUS").Total = DAUS("DIASF").Total + DAUS("DIASO").Total + DAUS("DIASP").Total _
                                                   + DAUS("DIASR").Total + DAUS("DIASS").Total

            End If
        Catch ex As Exception
            ' A missing key or other error is reported here, and "DAUS" keeps its previous values.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows in gdtAUSENTISMOSc with tipo 'C' for the worker's window and stores only Total
    ''' of "DIASC". There is no cap for payroll type "1" here.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASC As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            DIASC = mCONCEPTOS
            Dim Periodo = mPERIODO

            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' When the entry is captured, Cap1 is used as the total.
            If DIASC("DIASC").Capturado Then 'DIAS DE PERMISO CON SUELDO.
                DIASC("DIASC").Total = DIASC("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' The window is chosen by TipoCorteAusentismo, like the gdtFALTAS counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' The window start is moved up to a last movement date that falls inside the
                    ' window.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' The filter uses the same column names as the gdtFALTAS counters but runs
                    ' against gdtAUSENTISMOSc with tipo 'C'.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='C')"
                    DRs = gdtAUSENTISMOSc.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' Only Total is written, so Cap1 keeps whatever value it held before.
                    DIASC("DIASC").Total = lNUM_REG

                End If

            End If

        Catch ex As Exception
            ' Errors are reported with the method name and swallowed.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows in gdtAUSENTISMOSc with tipo 'D' and stores the count in Total of "DDESC". Cap1
    ''' is not changed and there is no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DDESC As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            DDESC = mCONCEPTOS
            Dim Periodo = mPERIODO

            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' A captured Cap1 is copied to Total and the table is skipped.
            If DDESC("DDESC").Capturado Then 'DIAS DE DESCANSO.
                DDESC("DDESC").Total = DDESC("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' "A" selects the cut-off dates. Any other value selects the period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' Days before a last movement that lies inside the window are left out of the
                    ' count.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' The filter matches the trimmed worker key, the inclusive date range and tipo
                    ' 'D'.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='D')"
                    DRs = gdtAUSENTISMOSc.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' The raw row count is stored with no upper limit.
                    DDESC("DDESC").Total = lNUM_REG

                End If

            End If

        Catch ex As Exception
            ' The message names this method, and processing continues after it.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows in gdtAUSENTISMOSc with tipo 'X' and stores the count in Total of "DIASX", with
    ''' no cap and no write to Cap1.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASX As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            DIASX = mCONCEPTOS
            Dim Periodo = mPERIODO
            'ENVIANDO VALORES A LAS VARIABLES.

            lNUM_REG = 0
            ' The captured value takes precedence over the table count.
            If DIASX("DIASX").Capturado Then 'DIAS DE DESCANSO X VACACIONES.
                DIASX("DIASX").Total = DIASX("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' TipoCorteAusentismo decides whether cut-off or period dates bound the count.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                    Else
                        lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                        lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                    End If

                    ' The start moves to FechaUltimoMov only when that date lies within the
                    ' window.
                    If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                        lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                    End If

                    ' Same filter shape as the other gdtAUSENTISMOSc counters, with tipo 'X'.
                    Strs = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (tipo ='X')"
                    DRs = gdtAUSENTISMOSc.Select(Strs)
                    lNUM_REG = DRs.Length

                    ' The number of matching rows becomes the total. No rows give 0.
                    DIASX("DIASX").Total = lNUM_REG

                End If
            End If


        Catch ex As Exception
            ' Any exception is shown and swallowed.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows in gdtVACACIONES whose CLAVE_AUSENTISMO is 'V' and stores the count in Total of
    ''' "DVAC". Unlike the absence counters, it does not check PagoVigencia, so it counts in both
    ''' modes.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DVAC As CLS_COLLECTION_CONCEPTOS

        Dim lFECHA_INICIAL_NOMINA As Date
        Dim lFECHA_FINAL_NOMINA As Date
        Dim lNUM_REG As Integer
        Dim DRs() As System.Data.DataRow
        Dim Strs As String
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            DVAC = mCONCEPTOS
            Dim Periodo = mPERIODO


            lNUM_REG = 0
            ' A captured value is copied straight to Total.
            If DVAC("DVAC").Capturado Then 'DIAS TOTAL  DE VACACIONES.
                DVAC("DVAC").Total = DVAC("DVAC").Cap1
            Else

                ' The window is chosen by TipoCorteVacaciones, which is separate from the absence
                ' setting.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    lFECHA_INICIAL_NOMINA = Periodo.FechaCorteInicial
                    lFECHA_FINAL_NOMINA = Periodo.FechaCorteFinal
                Else
                    lFECHA_INICIAL_NOMINA = Periodo.FechaInicial
                    lFECHA_FINAL_NOMINA = Periodo.FechaFinal
                End If

                ' A last movement date within the window becomes the start date.
                If Trabajador.FechaUltimoMov >= lFECHA_INICIAL_NOMINA And Trabajador.FechaUltimoMov <= lFECHA_FINAL_NOMINA Then
                    lFECHA_INICIAL_NOMINA = Trabajador.FechaUltimoMov
                End If
                ' The column names here are CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO rather
                ' than cve146 and fha194.
                Strs = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(lFECHA_INICIAL_NOMINA, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFECHA_FINAL_NOMINA, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                DRs = gdtVACACIONES.Select(Strs)
                lNUM_REG = DRs.Length

                ' Only Total is set, and c_DNOM_DiasDeNomina later reads it.
                DVAC("DVAC").Total = lNUM_REG
            End If


        Catch ex As Exception
            ' Errors are shown and swallowed, leaving "DVAC" unchanged from the point where the
            ' exception occurred.
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the payable days in "DNOM" from the worker's DiasTrabajados and the entries the
    ''' other methods have already filled. It gives priority to a captured DNOM, then to a captured
    ''' DVIG, and then computes according to PagoVigencia. The result is never left below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Tablas.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_VAC As Double = 0.0
        Dim DIAS_AUS As Double = 0.0
        Dim DIAS_TRA As Double = 0.0
        Dim DNOM As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc = Nothing

        Try

            Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            DNOM = mCONCEPTOS

            'ENVIANDO VALORES A LAS VARIABLES.

            If DNOM("DNOM").Capturado Then 'DIAS TOTAL DE NOMINA.
                ' A captured DNOM sets both DNOM and DVIG totals, so the two stay equal.
                DNOM("DNOM").Total = DNOM("DNOM").Cap1
                DNOM("DVIG").Total = DNOM("DNOM").Cap1
            Else
                ' When DVIG is captured, its Total is used, so that Total must already be filled
                ' before this call.
                If DNOM("DVIG").Capturado Then 'DIAS TOTAL DE NOMINA.
                    DNOM("DNOM").Total = DNOM("DVIG").Total
                Else
                    ' The "SI" branch starts from worked days minus vacation days. Any other value
                    ' takes the subtraction path that follows.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        'Obteniendo dias totales con vacaciones.
                        DNOM("DNOM").Total = Trabajador.DiasTrabajados - DNOM("DVAC").Total
                        ' Traced example: DiasTrabajados 15 and DVAC 3 give 12 here. DIAS_VAC and
                        ' DIAS_AUS still hold their initial 0.0, so with SEPD 1 the next line
                        ' gives 12 − 0 + 1 = 13.
                        DIAS_TRA = DNOM("DNOM").Total
                        DNOM("DNOM").Total = DIAS_TRA - (DIAS_VAC + DIAS_AUS) + DNOM("SEPD").Total

                    Else
                        'Obteniendo dias totales sin vacaciones.
                        DIAS_TRA = Trabajador.DiasTrabajados + DNOM("SEPD").Total
                        ' Vacation days and paid-permit days from "DIASC" are grouped together and
                        ' subtracted from worked days.
                        DIAS_VAC = DNOM("DVAC").Total + DNOM("DIASC").Total
                        ' The Total values of the eight absence entries are added into DIAS_AUS.
                        DIAS_AUS = DNOM("DIASF").Total + DNOM("DINCAP").Total + DNOM("DIASM").Total + DNOM("DIAST").Total + DNOM("DIASO").Total + DNOM("DIASP").Total + DNOM("DIASR").Total + DNOM("DIASS").Total
                        ' Example: DiasTrabajados 15 plus SEPD 0, minus DVAC 3 and DIASC 1, gives
                        ' 11. A negative result is clamped to 0 on the next lines.
                        DNOM("DNOM").Total = DIAS_TRA - DIAS_VAC
                        If DNOM("DNOM").Total < 0 Then
                            DNOM("DNOM").Total = 0
                        End If
                        'Obteniendo total de ausentismos
                        DNOM("DIASF").Cap1 = DNOM("DIASF").Total
                        ' Each absence entry's Cap1 is overwritten with its Total, so captured and
                        ' computed figures agree before DAUS is rebuilt.
                        DNOM("DINCAP").Cap1 = DNOM("DINCAP").Total
                        DNOM("DIASM").Cap1 = DNOM("DIASM").Total
                        DNOM("DIAST").Cap1 = DNOM("DIAST").Total
                        DNOM("DIASO").Cap1 = DNOM("DIASO").Total
                        DNOM("DIASP").Cap1 = DNOM("DIASP").Total
                        DNOM("DIASR").Cap1 = DNOM("DIASR").Total
                        DNOM("DIASS").Cap1 = DNOM("DIASS").Total

                        ' "DAUS" is rebuilt here over eight entries, which is a wider set than the
                        ' five that c_DAUS_DiasDeAusentismos sums. Because of that, values
                        ' c_DAUS_DiasDeAusentismos stored earlier are replaced.
                        DNOM("DAUS").Cap1 = DNOM("DINCAP").Cap1 + DNOM("DIASM").Cap1 + DNOM("DIAST").Cap1 + DNOM("DIASF").Cap1 + DNOM("DIASO").Cap1 + DNOM("DIASP").Cap1 + DNOM("DIASR").Cap1 + DNOM("DIASS").Cap1
                        DNOM("DAUS").Total = DNOM("DINCAP").Total + DNOM("DIASM").Total + DNOM("DIAST").Total + DNOM("DIASF").Total + DNOM("DIASO").Total + DNOM("DIASP").Total + DNOM("DIASR").Total + DNOM("DIASS").Total
                        DNOM("DAUS").Total = DNOM("DIASF").Total + DNOM("DINCAP").Total + DNOM("DIASM").Total + DNOM("DIAST").Total + DNOM("DIASO").Total + DNOM("DIASP").Total + DNOM("DIASR").Total + DNOM("DIASS").Total

                        ' Continuing the example, 11 days minus 2 absence days leaves 9 payable
                        ' days.
                        DNOM("DNOM").Total = DNOM("DNOM").Total - DNOM("DAUS").Total
                    End If
                End If
            End If
            ' This final clamp covers every branch. For example, 11 − 14 = −3 becomes 0, and a
            ' negative captured value also becomes 0.
            If DNOM("DNOM").Total < 0 Then
                DNOM("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker key is added to the message to identify which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + Trabajador.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

End Class
