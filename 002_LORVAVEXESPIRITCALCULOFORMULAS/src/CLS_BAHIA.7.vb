' Computes per-period day counts for one worker's payroll concepts and stores them in the concept
' collection's Cap1 and Total fields. The counts cover incapacities by classification, absences
' and permissions by type, and rest days. Most methods follow one pattern. A concept marked
' Capturado keeps its hand-entered Cap1 as Total. Otherwise, when gPARAMS02.PagoVigencia is "NO",
' the method picks a date window, counts the rows in a shared global DataTable for that worker,
' window and type letter, and writes the count back. c_DAUS_DiasDeAusentismos only adds up the
' values other concepts already hold, so it must run after they have been filled. Each function
' has no Return, so it returns Nothing. Errors are shown in a message box instead of being raised.
#Region " Imports "

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports VB = Microsoft.VisualBasic

#End Region

Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

#Region "Formulas"


    ''' <summary>
    ''' Fills concept DINCAP with the number of incapacity rows (tipo 'I', clasificacion 'E') dated
    ''' within the worker's window, unless the concept was captured by hand.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            ' A manually captured value wins. Total is copied from Cap1 and the table is never
            ' read, so the count below runs only for uncaptured concepts.
            If mCol.Item("DINCAP").Capturado = True Then
                mCol.Item("DINCAP").Total = mCol.Item("DINCAP").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", neither Cap1 nor Total is written
                ' here, so the concept keeps whatever values it already held.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteIncapacidades "A" selects the period's cutoff dates. Any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    ' A last-movement date inside the window moves the start up to it, so earlier
                    ' rows drop out. For example, window 01/03–15/03 with last movement 10/03
                    ' becomes 10/03–15/03, while a movement on 20/02 or 20/03 leaves the window
                    ' unchanged. Both bounds are inclusive.
                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    ' The filter is a DataTable expression evaluated in memory. Doubling single
                    ' quotes in the trimmed worker key stops a quote inside the key from closing
                    ' the literal early. Dates are written as day/month/year text inside the
                    ' literals.
                    lsSql = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(FECHA>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and FECHA<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='I') and (clasificacion = 'E')"
                    ' Select reads only rows already loaded into the shared gdtINCAPACIDADES
                    ' table, so the result depends on what was loaded there before this runs.
                    lRow = gdtINCAPACIDADES.Select(lsSql)

                    ' Each matching row counts as one day, so the result is a row count, not a sum
                    ' of any quantity column.
                    lCantidad = lRow.Length

                    ' For payroll type "1" the count is capped at 6. For example, 8 matching rows
                    ' give 6 for type "1" but stay 8 for any other type. Trim lets a padded key
                    ' such as "1 " still match.
                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    ' Both Cap1 and Total receive the count, so c_DAUS_DiasDeAusentismos sees the
                    ' same value whichever of the two it adds.
                    mCol.Item("DINCAP").Cap1 = lCantidad
                    mCol.Item("DINCAP").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            ' Any exception, such as a missing concept key or a null worker field, is only shown
            ' in a message box. The function then returns Nothing and leaves whatever had already
            ' been written.
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the DINCAP method, but it counts incapacity rows with clasificacion 'M' and
    ''' writes the result into DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASM").Capturado = True Then
                mCol.Item("DIASM").Total = mCol.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses the incapacity cutoff setting, the same as the DINCAP method, so both
                    ' methods always use the same window for a given worker and period.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(FECHA>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and FECHA<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='I') and (clasificacion = 'M')"
                    ' Reads the same gdtINCAPACIDADES table as DINCAP. Only the classification
                    ' letter in the filter differs, so a row is counted by at most one of the
                    ' incapacity concepts.
                    lRow = gdtINCAPACIDADES.Select(lsSql)

                    lCantidad = lRow.Length

                    ' The same 6-day cap for payroll type "1" applies here.
                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    mCol.Item("DIASM").Cap1 = lCantidad
                    mCol.Item("DIASM").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps again, for incapacity rows with clasificacion 'T', writing into DIAST. Cap1 and
    ''' Total both end up with the capped count.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIAST").Capturado = True Then
                mCol.Item("DIAST").Total = mCol.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(FECHA>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and FECHA<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='I') and (clasificacion = 'T')"
                    ' Counts rows in gdtINCAPACIDADES matching the worker, the window and
                    ' classification 'T'.
                    lRow = gdtINCAPACIDADES.Select(lsSql)

                    lCantidad = lRow.Length

                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    mCol.Item("DIAST").Cap1 = lCantidad
                    mCol.Item("DIAST").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS and writes them into DIASO. It uses columns cve146 and
    ''' fha194 for worker key and date, and takes its window from TipoCorteAusentismo instead of the
    ''' incapacity setting.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASO").Capturado = True Then
                mCol.Item("DIASO").Total = mCol.Item("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo drives the window for every absence and rest-day counter
                    ' in this class. It can differ from the incapacity setting, so incapacities
                    ' and absences may be counted over different date ranges.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='O')"
                    ' gdtFALTAS is shared by the O, P, R and S counters. Each counts only its own
                    ' tipo letter, so a single row adds to at most one of them.
                    lRow = gdtFALTAS.Select(lsSql)

                    lCantidad = lRow.Length

                    ' Payroll type "1" caps this absence count at 6, as with incapacities.
                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    mCol.Item("DIASO").Cap1 = lCantidad
                    mCol.Item("DIASO").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for type 'P' rows in gdtFALTAS, writing into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASP").Capturado = True Then
                mCol.Item("DIASP").Total = mCol.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='P')"
                    ' Only tipo 'P' rows within the adjusted window for this worker are counted.
                    lRow = gdtFALTAS.Select(lsSql)

                    lCantidad = lRow.Length

                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    mCol.Item("DIASP").Cap1 = lCantidad
                    mCol.Item("DIASP").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for type 'R' rows in gdtFALTAS, writing into DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASR").Capturado = True Then
                mCol.Item("DIASR").Total = mCol.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='R')"
                    lRow = gdtFALTAS.Select(lsSql)

                    lCantidad = lRow.Length

                    ' With payroll type "1", 9 matching rows would be stored as 6 in both Cap1 and
                    ' Total.
                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    mCol.Item("DIASR").Cap1 = lCantidad
                    mCol.Item("DIASR").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for type 'S' rows in gdtFALTAS, writing into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASS").Capturado = True Then
                mCol.Item("DIASS").Total = mCol.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='S')"
                    ' Counts the worker's type 'S' rows within the window chosen by
                    ' TipoCorteAusentismo.
                    lRow = gdtFALTAS.Select(lsSql)

                    lCantidad = lRow.Length

                    If mT.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                        lCantidad = 6
                    End If

                    mCol.Item("DIASS").Cap1 = lCantidad
                    mCol.Item("DIASS").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS to the sum of concepts DIASF, DIASO, DIASP, DIASR and DIASS. It does not query any
    ''' table, so those concepts must already be filled for the current worker and period or stale
    ''' values are summed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            ' There is no Capturado check here. Whenever PagoVigencia is "NO", DAUS is overwritten
            ' even if it was entered by hand. With any other value, DAUS is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaIni = mP.FechaCorteInicial
                    lFechaFin = mP.FechaCorteFinal
                Else
                    lFechaIni = mP.FechaInicial
                    lFechaFin = mP.FechaFinal
                End If

                If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                    lFechaIni = mT.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. For example, DIASF 1, DIASO 0, DIASP 2,
                ' DIASR 0 and DIASS 1 give 4. The values already hold each counter's 6-day cap, so
                ' the sum can exceed 6.
                mCol.Item("DAUS").Cap1 = mCol.Item("DIASF").Cap1 + _
                                         mCol.Item("DIASO").Cap1 + _
                                         mCol.Item("DIASP").Cap1 + _
                                         mCol.Item("DIASR").Cap1 + _
                                         mCol.Item("DIASS").Cap1

                ' The four counters above set Total equal to Cap1 in both of their branches. So
                ' the Total sum can differ from the Cap1 sum only through DIASF.
                mCol.Item("DAUS").Total = mCol.Item("DIASF").Total + _
                                          mCol.Item("DIASO").Total + _
                                          mCol.Item("DIASP").Total + _
                                          mCol.Item("DIASR").Total + _
                                          mCol.Item("DIASS").Total
            End If

        Catch ex As Exception
            ' A missing concept key, for example DIASF absent from the collection, ends here and
            ' leaves DAUS unchanged.
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc for DIASC, using the same key, date columns and
    ''' absence cutoff setting as the gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASC").Capturado = True Then
                mCol.Item("DIASC").Total = mCol.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='C')"
                    ' This method reads gdtAUSENTISMOSc, not gdtFALTAS, so type 'C' rows in
                    ' gdtFALTAS are not counted here.
                    lRow = gdtAUSENTISMOSc.Select(lsSql)

                    lCantidad = lRow.Length

                    ' Only Total is set. Cap1 keeps its previous value, and no 6-day cap applies
                    ' regardless of payroll type.
                    mCol.Item("DIASC").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as DIASC, counting type 'D' rows in gdtAUSENTISMOSc and writing only
    ''' DDESC.Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DDESC").Capturado = True Then
                mCol.Item("DDESC").Total = mCol.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='D')"
                    ' The window here is the one chosen by TipoCorteAusentismo, trimmed to the
                    ' last movement date when that date falls inside it.
                    lRow = gdtAUSENTISMOSc.Select(lsSql)

                    lCantidad = lRow.Length

                    ' The count is stored uncapped, and Cap1 is left untouched.
                    mCol.Item("DDESC").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as DIASC, counting type 'X' rows in gdtAUSENTISMOSc and writing only
    ''' DIASX.Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Try
            Dim lFechaIni, lFechaFin As Date

            Dim lRow() As DataRow
            Dim lsSql As String
            Dim mT As CLS_TRABAJADORc

            mT = mTRABAJADOR
            mCol = mCONCEPTOS
            Dim mP As CLS_PERIODO
            mP = mPERIODO

            Dim lCantidad As Integer = 0


            If mCol.Item("DIASX").Capturado = True Then
                mCol.Item("DIASX").Total = mCol.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaIni = mP.FechaCorteInicial
                        lFechaFin = mP.FechaCorteFinal
                    Else
                        lFechaIni = mP.FechaInicial
                        lFechaFin = mP.FechaFinal
                    End If

                    If mT.FechaUltimoMov >= lFechaIni And mT.FechaUltimoMov <= lFechaFin Then
                        lFechaIni = mT.FechaUltimoMov
                    End If

                    lsSql = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & VB.Format(lFechaIni, "dd/MM/yyyy") & "' " & _
                            "and fha194<='" & VB.Format(lFechaFin, "dd/MM/yyyy") & "') " & _
                            "and (tipo ='X')"
                    ' The type letter 'X' is the only difference from the DIASC and DDESC filters,
                    ' so each gdtAUSENTISMOSc row feeds at most one of these three concepts.
                    lRow = gdtAUSENTISMOSc.Select(lsSql)

                    lCantidad = lRow.Length

                    ' Total receives the raw row count with no cap. Cap1 is not written.
                    mCol.Item("DIASX").Total = lCantidad
                End If
            End If

        Catch ex As Exception
            ' Errors are reported with the method name and then swallowed, and DIASX keeps any
            ' earlier value.
            System.Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

End Class
