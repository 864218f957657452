' Computes day counts for absence-type payroll concepts of one worker in one period. Each result
' is written into the worker's concept collection rather than returned. Each counting method
' follows the same path. If a day count was already captured by hand, it becomes the concept's
' total. Otherwise, and only when gPARAMS02.PagoVigencia is "NO", the method picks a date window
' from either the cut dates or the period dates. It moves the window start to the worker's last
' movement date when that date falls inside it, then counts the rows of a global DataTable that
' match the worker, the window and a one-letter type. The DAUS method counts nothing itself; it
' adds up five other concepts, so those must already be computed in the same run.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region " FORMULAS DE CADA CONCEPTO "

#Region " DIAS AUSENTISMO"

    '============================================
    '= CONCEPTO DIASM = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        ' Inside the nested With blocks a leading dot resolves to the innermost target, mPERIODO,
        ' so .FechaCorteInicial and .FechaInicial are period dates. The worker and the concept
        ' collection are always named in full.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A hand-captured value wins: Cap1 holds the entered days and is copied to
                        ' Total without reading any table. The automatic count below runs only for
                        ' concepts not marked as captured.
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' When PagoVigencia is anything other than "NO", nothing is written in
                            ' the uncaptured case, so Cap1 and Total keep whatever values they
                            ' held before this call.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                ' TipoCorteIncapacidades "A" selects the period's cut dates as the
                                ' counting window; any other value uses the period's own start and
                                ' end dates. The incapacity concepts read this setting, while the
                                ' absence concepts further down read TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If

                                ' Both bounds are inclusive. Example: a window of 01/01 to 01/15
                                ' with a last movement on 01/10 becomes 01/10 to 01/15, so rows
                                ' dated 01/01 to 01/09 are not counted. A movement date outside
                                ' the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' The worker key is trimmed and placed in quotes. Dates are
                                ' written month first between # signs, the form DataTable
                                ' expressions read as date literals. A row must match the worker,
                                ' fall in the window, have tipo 'I' and have clasificacion 'M'.
                                Dim FILTRO As String = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and FECHA<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='I') and (clasificacion = 'M')"
                                Dim faltas() As System.Data.DataRow
                                faltas = gdtINCAPACIDADES.Select(FILTRO)
                                ' Each matching row counts as one day, so the result is a plain
                                ' row count, 0 when nothing matches. No cap is applied to this
                                ' concept.
                                total = faltas.Length

                                ' Cap1 receives the same count as Total, so code that reads Cap1
                                ' gets the computed value just as it would a captured one.
                                mCONCEPTOS.Item("DIASM").Cap1 = total
                                mCONCEPTOS.Item("DIASM").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message is prefixed with the method name and the exception is not rethrown. The
            ' run continues with this concept as it stood when the error occurred.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DIAST = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' Same flow as the maternity count above: a captured value is copied to
                        ' Total, otherwise rows are counted.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                ' Uses the incapacity cut setting, the same one the maternity
                                ' count reads, so both incapacity concepts always share one
                                ' window.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Same table and columns as the maternity count. Only
                                ' clasificacion 'T' differs, so a row classed 'M' is never counted
                                ' here, and no row is counted by both.
                                Dim FILTRO As String = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and FECHA<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='I') and (clasificacion = 'T')"
                                Dim faltas() As System.Data.DataRow
                                faltas = gdtINCAPACIDADES.Select(FILTRO)
                                total = faltas.Length

                                mCONCEPTOS.Item("DIAST").Cap1 = total
                                ' Both Cap1 and Total hold the uncapped count; the payroll-type
                                ' cap used by the absence concepts below is not applied to
                                ' incapacities.
                                mCONCEPTOS.Item("DIAST").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported with this method's name and swallowed, like every counting
            ' method here.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DIASO = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' The captured value is copied unchanged, so the cap of 6 further down
                        ' does not limit a hand-entered count.
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                ' Absence concepts choose their window from TipoCorteAusentismo.
                                ' Incapacities and absences can therefore use different windows
                                ' within the same period.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                ' The last-movement date trims the window start exactly as in the
                                ' incapacity counts.
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Reads gdtFALTAS, whose worker key and date columns are cve146
                                ' and fha194 rather than the incapacity table's names. Rows are
                                ' selected by tipo 'O' alone, with no clasificacion test.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='O')"
                                Dim faltas() As System.Data.DataRow
                                faltas = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                                total = faltas.Length

                                ' For payroll type "1" the count is capped at 6: 8 matching rows
                                ' give 6, while 4 rows stay 4. Other payroll types keep the full
                                ' count, and the trimmed key must equal "1" exactly.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And total > 6 Then
                                    total = 6
                                End If

                                ' DAUS later adds this Cap1 and Total, so the capped value is what
                                ' flows into the absence sum.
                                mCONCEPTOS.Item("DIASO").Cap1 = total
                                mCONCEPTOS.Item("DIASO").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DIASP = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' As with the other concepts, a captured value skips both the table count
                        ' and the cap.
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Same filter shape on gdtFALTAS with tipo 'P'; a row with any
                                ' other tipo is not counted here.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='P')"
                                Dim faltas() As System.Data.DataRow
                                faltas = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                                total = faltas.Length

                                ' The same cap of 6 for payroll type "1" applies: 7 rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And total > 6 Then
                                    total = 6
                                End If

                                ' This concept is one of the five DAUS adds, through both Cap1 and
                                ' Total.
                                mCONCEPTOS.Item("DIASP").Cap1 = total
                                mCONCEPTOS.Item("DIASP").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DIASR = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A captured value is copied to Total unchanged; neither the table nor the
                        ' cap is used.
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Counts tipo 'R' rows of gdtFALTAS in the window, one day per
                                ' row.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='R')"
                                Dim faltas() As System.Data.DataRow
                                faltas = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                                total = faltas.Length

                                ' Capped at 6 for payroll type "1", like the other gdtFALTAS
                                ' counts.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And total > 6 Then
                                    total = 6
                                End If

                                ' Feeds DAUS the same way as DIASO and DIASP.
                                mCONCEPTOS.Item("DIASR").Cap1 = total
                                mCONCEPTOS.Item("DIASR").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DIASS = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A captured value bypasses the count and the cap, as in the previous
                        ' concepts.
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Counts tipo 'S' rows of gdtFALTAS; the window and key handling
                                ' match the other absence concepts.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='S')"
                                Dim faltas() As System.Data.DataRow
                                faltas = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                                total = faltas.Length

                                ' Capped at 6 for payroll type "1": 10 rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And total > 6 Then
                                    total = 6
                                End If

                                ' Last of the four gdtFALTAS concepts that DAUS adds together.
                                mCONCEPTOS.Item("DIASS").Cap1 = total
                                mCONCEPTOS.Item("DIASS").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DMAT = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A captured value is copied to Total; only uncaptured concepts query the
                        ' table.
                        If mCONCEPTOS.Item("DMAT").Capturado = True Then
                            mCONCEPTOS.Item("DMAT").Total = mCONCEPTOS.Item("DMAT").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Uses the same cve146, fha194 and tipo column names as the
                                ' gdtFALTAS filters, with tipo 'K'.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='K')"
                                Dim faltas() As System.Data.DataRow
                                ' Reads gdtAUSENTISMOSc instead of gdtFALTAS, so a tipo 'K' row in
                                ' gdtFALTAS is not counted here.
                                faltas = MOD_TABLAS.gdtAUSENTISMOSc.Select(FILTRO)
                                total = faltas.Length

                                ' The cap of 6 for payroll type "1" applies here too. DAUS does
                                ' not include this concept, so these days stay out of the summed
                                ' absence days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And total > 6 Then
                                    total = 6
                                End If

                                mCONCEPTOS.Item("DMAT").Cap1 = total
                                mCONCEPTOS.Item("DMAT").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported with this method's name and swallowed.
            MessageBox.Show("c_DMAT_DiasMatrimonio : " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DDEF = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A captured value is copied to Total and the table is not read.
                        If mCONCEPTOS.Item("DDEF").Capturado = True Then
                            mCONCEPTOS.Item("DDEF").Total = mCONCEPTOS.Item("DDEF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Counts tipo 'Z' rows in the same window as the other absence
                                ' concepts.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='Z')"
                                Dim faltas() As System.Data.DataRow
                                ' Same table as DMAT, gdtAUSENTISMOSc.
                                faltas = MOD_TABLAS.gdtAUSENTISMOSc.Select(FILTRO)
                                total = faltas.Length

                                ' Capped at 6 for payroll type "1", like DMAT.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And total > 6 Then
                                    total = 6
                                End If

                                ' Like DMAT, this count is not part of DAUS.
                                mCONCEPTOS.Item("DDEF").Cap1 = total
                                mCONCEPTOS.Item("DDEF").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DAUS = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0
                        ' DAUS has no Capturado check. When PagoVigencia is "NO" the sum is always
                        ' recomputed and replaces any captured DAUS value; otherwise DAUS keeps
                        ' its earlier values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FECHAINI As Date
                            Dim FECHAFIN As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FECHAINI = .FechaCorteInicial
                                FECHAFIN = .FechaCorteFinal
                            Else
                                FECHAINI = .FechaInicial
                                FECHAFIN = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov

                            ' Adds the Cap1 values of DIASF, DIASO, DIASP, DIASR and DIASS as they
                            ' stand at this moment, so those concepts must be computed before this
                            ' method runs. Example: 2 + 0 + 1 + 3 + 0 gives 6. DMAT, DDEF, DIASC
                            ' and DDESC are not included.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Totals are summed separately from Cap1. For DIASO, DIASP, DIASR and
                            ' DIASS, Cap1 and Total end equal on each path that writes them, so
                            ' the two sums can differ only through DIASF or values left from
                            ' before.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported with this method's name and swallowed; a failed sum leaves DAUS
            ' as it was.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DIASC = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A captured value is copied to Total; otherwise the days are counted from
                        ' the table below.
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Counts tipo 'C' rows of gdtAUSENTISMOSc in the window.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='C')"
                                Dim faltas() As System.Data.DataRow
                                faltas = MOD_TABLAS.gdtAUSENTISMOSc.Select(FILTRO)
                                ' No payroll-type cap is applied, so 9 matching rows give 9 for
                                ' every payroll type.
                                total = faltas.Length

                                ' Only Total is written; Cap1 keeps its earlier value, unlike the
                                ' capped concepts above, so code reading Cap1 does not see this
                                ' count.
                                mCONCEPTOS.Item("DIASC").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported with this method's name and swallowed.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function

    '============================================
    '= CONCEPTO DDESC = 1er Dia Captura Manual
    '============================================
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim total As Integer = 0

                        ' A captured value is copied to Total; otherwise the days are counted from
                        ' the table below.
                        If mCONCEPTOS.Item("DDESC").Capturado = True Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FECHAINI As Date
                                Dim FECHAFIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FECHAINI = .FechaCorteInicial
                                    FECHAFIN = .FechaCorteFinal
                                Else
                                    FECHAINI = .FechaInicial
                                    FECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then FECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' Counts tipo 'D' rows in the same window as the other absence
                                ' concepts.
                                Dim FILTRO As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>=#" + Format(FECHAINI, "MM/dd/yyyy") + "# and fha194<=#" + Format(FECHAFIN, "MM/dd/yyyy") + "#) and (tipo ='D')"
                                Dim faltas() As System.Data.DataRow
                                ' Same table as DIASC, gdtAUSENTISMOSc, with no cap for payroll
                                ' type "1".
                                faltas = MOD_TABLAS.gdtAUSENTISMOSc.Select(FILTRO)
                                total = faltas.Length

                                ' As with DIASC, only Total receives the count and Cap1 is left
                                ' unchanged.
                                mCONCEPTOS.Item("DDESC").Total = total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported with this method's name and swallowed, leaving DDESC as it
            ' stood.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
