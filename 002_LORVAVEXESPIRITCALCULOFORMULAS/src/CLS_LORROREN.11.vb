' Fills day-count payroll concepts for one worker and one period by counting dated rows in shared
' in-memory tables. Unjustified absences, solidarity leave, unpaid leave, tardiness and
' suspensions come from gdtFALTAS; paternity leave and paid leave come from gdtAUSENTISMOSc;
' general, maternity and work-risk incapacities come from gdtINCAPACIDADES. A concept flagged
' Capturado keeps its typed Cap1 as its Total. Otherwise the method builds a date window from
' gPARAMS02, starts it at the worker's FechaUltimoMov when that date falls inside it, counts
' matching rows and writes the count back to the concept. c_DAUS_DiasDeAusentismos adds up five of
' those counts, so it must run after them on the same CONCEPTOS collection.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.GEN_CALCULO
Imports System.Windows.Forms

#End Region

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO
#Region "CONCEPTOS"

    ''' <summary>
    ''' Sets concept DIASF to the number of 'F' rows in gdtFALTAS for this worker inside the absence
    ''' window. Counting happens only when the concept is not captured and PagoVigencia is "NO". The
    ''' result feeds c_DAUS_DiasDeAusentismos through both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            ' A captured value wins. Total is copied from the typed Cap1, and no table is read, so
            ' absences recorded in gdtFALTAS are ignored for this worker and period.
            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else

                ' With any PagoVigencia other than "NO", and no capture, nothing is written. Cap1
                ' and Total then keep whatever values the collection already held.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" picks the period's cut-off dates (FechaCorteInicial/FechaCorteFinal),
                    ' and any other value picks its calendar dates. The absence-type methods read
                    ' TipoCorteAusentismo, while the incapacity methods read
                    ' TipoCorteIncapacidades, so the two windows can differ for the same period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso

                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        ' The window start moves only when FechaUltimoMov lies inside the
                        ' inclusive window. For a period running from the 1st to the 15th with
                        ' FechaUltimoMov on the 8th, the window becomes the 8th to the 15th. An
                        ' 'F' row dated the 3rd is then skipped, while one dated the 10th still
                        ' counts. A FechaUltimoMov before the 1st or after the 15th leaves the
                        ' window as it was.
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    'obtiene las faltas del trabajador
                    AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='F')"
                    ' The filter uses DataTable.Select expression syntax. Single quotes in the key
                    ' are doubled so they stay inside the string literal, both date bounds are
                    ' inclusive, and the bounds are written as day/month/year text. Each returned
                    ' row adds one day, so two rows on the same date count as two days.
                    AusFilas = gdtFALTAS.Select(AusSelect)

                    ' obtenemos el numero de dias de faltas injustificadas
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' Payroll type "1" has its count clamped to 6: eight matching rows give 6,
                        ' while four rows stay 4. Any other ClaveTipoNomina keeps the raw count
                        ' however large it is.
                        num_asis = 6
                    End If

                    ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos sum either field
                    ' and get the same figure for a computed concept.
                    CONCEPTOS("DIASF").Cap1 = num_asis
                    CONCEPTOS("DIASF").Total = num_asis
                End If
            End If
        Catch ex As Exception
            ' A failure anywhere above is shown in a message box prefixed with the method name and
            ' is not rethrown. Concept fields written before the failure keep their new values,
            ' and later fields keep their old ones.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DPXP to the number of 'PP' rows in gdtAUSENTISMOSc for this worker inside the
    ''' absence window. Unlike most methods here, it has no PagoVigencia gate and no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            If CONCEPTOS("DPXP").Capturado Then
                CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
            Else

                ' There is no PagoVigencia check, so a non-captured DPXP is always recounted, even
                ' when the other absence concepts are left untouched.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_inicio = PERIODO.FechaCorteInicial
                    fecha_fin = PERIODO.FechaCorteFinal
                Else
                    fecha_inicio = PERIODO.FechaInicial
                    fecha_fin = PERIODO.FechaFinal
                End If


                ' Saca los items de antiguedad a la fecha de reingreso
                If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                    fecha_inicio = TRABAJADOR.FechaUltimoMov
                End If

                AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                            "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                            "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                            "') and (tipo ='PP')"
                ' gdtAUSENTISMOSc is queried with the same cve146/fha194 column names used for
                ' gdtFALTAS, so both tables must expose those columns for the filter to evaluate.
                AusFilas = gdtAUSENTISMOSc.Select(AusSelect)
                num_asis = AusFilas.Length

                ' No payroll-type clamp is applied: a type "1" worker with nine 'PP' rows gets 9
                ' here, where the gdtFALTAS-based concepts would stop at 6.
                CONCEPTOS("DPXP").Cap1 = num_asis
                CONCEPTOS("DPXP").Total = num_asis

            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DINCAP to the number of gdtINCAPACIDADES rows with tipo 'I' and clasificacion
    ''' 'E' for this worker inside the incapacity window. It follows the same capture, PagoVigencia
    ''' and 6-day rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The window comes from TipoCorteIncapacidades rather than
                    ' TipoCorteAusentismo. With "A" the period's cut-off dates are used, and
                    ' otherwise its calendar dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    ' gdtINCAPACIDADES uses CLAVE_TRABAJADOR and FECHA instead of cve146/fha194. A
                    ' row needs both tipo 'I' and clasificacion 'E', so an incapacity with
                    ' clasificacion 'M' or 'T' lands in DIASM or DIAST instead, and other
                    ' clasificaciones are counted by none of the three.
                    AusSelect = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (FECHA>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and FECHA<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='I') and (clasificacion = 'E')"
                    AusFilas = gdtINCAPACIDADES.Select(AusSelect)
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' The same clamp applies as for absences: payroll type "1" with seven 'E'
                        ' incapacity rows records 6.
                        num_asis = 6
                    End If

                    CONCEPTOS("DINCAP").Cap1 = num_asis
                    CONCEPTOS("DINCAP").Total = num_asis

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DIASM like c_DINCAP_DiasIncapacidadEG, but it counts only rows with
    ''' clasificacion 'M'. It shares that method's window rules, PagoVigencia gate and 6-day clamp
    ''' for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            If CONCEPTOS("DIASM").Capturado Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        ' The window is cut to start at FechaUltimoMov only when that date is
                        ' inside it, so rows dated before that date in the same period are left
                        ' out of DIASM.
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    AusSelect = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (FECHA>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and FECHA<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='I') and (clasificacion = 'M')"
                    AusFilas = gdtINCAPACIDADES.Select(AusSelect)
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' Clamping happens before both fields are written, so Cap1 and Total both
                        ' hold the clamped value and the raw row count is not kept anywhere.
                        num_asis = 6
                    End If

                    CONCEPTOS("DIASM").Cap1 = num_asis
                    CONCEPTOS("DIASM").Total = num_asis


                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DIAST like c_DINCAP_DiasIncapacidadEG, but it counts only rows with
    ''' clasificacion 'T'. It shares that method's window rules, PagoVigencia gate and 6-day clamp
    ''' for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    AusSelect = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (FECHA>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and FECHA<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='I') and (clasificacion = 'T')"
                    ' The same gdtINCAPACIDADES table is read three times per worker, once each
                    ' for DINCAP, DIASM and DIAST. The clasificacion clauses 'E', 'M' and 'T' do
                    ' not overlap, so a single row adds to at most one of them.
                    AusFilas = gdtINCAPACIDADES.Select(AusSelect)
                    num_asis = AusFilas.Length


                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        num_asis = 6
                    End If

                    CONCEPTOS("DIAST").Cap1 = num_asis
                    CONCEPTOS("DIAST").Total = num_asis
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DIASO to the number of 'O' rows in gdtFALTAS for this worker inside the absence
    ''' window. It is one of the five concepts summed by c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0


            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses TipoCorteAusentismo like the other gdtFALTAS-based concepts, so DIASF,
                    ' DIASO, DIASP, DIASR and DIASS all count over the same window for a given
                    ' worker and period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='O')"
                    ' The filter differs from DIASF only in tipo 'O', so a row is counted by at
                    ' most one of the gdtFALTAS-based concepts, depending on its tipo.
                    AusFilas = gdtFALTAS.Select(AusSelect)
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' Clamped to 6 for payroll type "1" on its own, so the sum in DAUS can
                        ' still exceed 6 when several absence types each contribute.
                        num_asis = 6
                    End If

                    CONCEPTOS("DIASO").Cap1 = num_asis
                    CONCEPTOS("DIASO").Total = num_asis

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DIASP to the number of 'P' rows in gdtFALTAS for this worker inside the absence
    ''' window. It is one of the five concepts summed by c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        ' Leaves the window start unchanged when FechaUltimoMov is outside the
                        ' window. For example, a movement dated before FechaInicial keeps the
                        ' whole period in range.
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='P')"
                    AusFilas = gdtFALTAS.Select(AusSelect)
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' A type "1" worker with ten 'P' rows records 6; one with three records 3.
                        num_asis = 6
                    End If

                    CONCEPTOS("DIASP").Cap1 = num_asis
                    CONCEPTOS("DIASP").Total = num_asis

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept DIASR to the number of 'R' rows in gdtFALTAS for this worker inside the absence
    ''' window. Each row counts as one day, and the result is one of the five concepts summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            Else

                ' When PagoVigencia is not "NO", DIASR is not recomputed, and DAUS is not
                ' recomputed either, since it is gated by the same setting.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    ' obtenemos los días de retardo
                    AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='R')"
                    ' Tardiness rows are counted one per row, the same way as the other gdtFALTAS
                    ' types, with the same inclusive date bounds.
                    AusFilas = gdtFALTAS.Select(AusSelect)
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' The 6-day clamp applies here too, so eight 'R' rows for a type "1"
                        ' worker become 6.
                        num_asis = 6
                    End If

                    ' obtenemos el numero de dias de retardo
                    CONCEPTOS("DIASR").Cap1 = num_asis
                    CONCEPTOS("DIASR").Total = num_asis

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept DIASS to the number of 'S' rows in gdtFALTAS for this worker inside the absence
    ''' window. It is the last of the five concepts summed by c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0


            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        ' Rows dated between the window start and FechaUltimoMov are excluded, so
                        ' a suspension row on the 5th is not counted when FechaUltimoMov is the
                        ' 6th of the same window.
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='S')"
                    AusFilas = gdtFALTAS.Select(AusSelect)
                    num_asis = AusFilas.Length

                    ' Aquí identificamos si es quincenal
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And num_asis > 6 Then
                        ' Clamped to 6 for payroll type "1", like the other gdtFALTAS counts.
                        num_asis = 6
                    End If

                    CONCEPTOS("DIASS").Cap1 = num_asis
                    CONCEPTOS("DIASS").Total = num_asis

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept DAUS as the sum of DIASF, DIASO, DIASP, DIASR and DIASS, reading their current
    ''' Cap1 and Total. It queries no table, so those five methods must already have run on this
    ''' CONCEPTOS collection for the sum to reflect this period. DIASC, DPXP and the incapacity
    ''' concepts are not included.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0

            ' DAUS has no Capturado check, so a value typed into it is overwritten whenever
            ' PagoVigencia is "NO". Otherwise DAUS is left untouched. As an example, DIASF 2,
            ' DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give a DAUS Total of 6, and Cap1 is summed the
            ' same way.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_inicio = PERIODO.FechaCorteInicial
                    fecha_fin = PERIODO.FechaCorteFinal
                Else
                    fecha_inicio = PERIODO.FechaInicial
                    fecha_fin = PERIODO.FechaFinal
                End If


                ' Saca los items de antiguedad a la fecha de reingreso
                If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                    fecha_inicio = TRABAJADOR.FechaUltimoMov
                End If

                ' sumamos todos los items que afectan al ausentismo
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + _
                                         CONCEPTOS("DIASO").Cap1 + _
                                         CONCEPTOS("DIASP").Cap1 + _
                                         CONCEPTOS("DIASR").Cap1 + _
                                         CONCEPTOS("DIASS").Cap1

                ' sumamos todos los items que afectan al ausentismo
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + _
                                          CONCEPTOS("DIASO").Total + _
                                          CONCEPTOS("DIASP").Total + _
                                          CONCEPTOS("DIASR").Total + _
                                          CONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            ' A missing concept key or a failing addition is reported in a message box and not
            ' rethrown. If the Cap1 sum succeeded before the failure, DAUS may hold an updated
            ' Cap1 next to an old Total.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets concept DIASC to the number of 'C' rows in gdtAUSENTISMOSc for this worker inside the
    ''' absence window. It uses the capture and PagoVigencia rules of the other concepts but has no
    ''' 6-day clamp and is not part of DAUS.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim fecha_inicio As DateTime
            Dim fecha_fin As DateTime
            Dim num_asis As Integer
            Dim AusFilas() As DataRow
            Dim AusSelect As String

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            PERIODO = mPERIODO
            num_asis = 0


            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Uses TipoCorteAusentismo, so DIASC counts over the same window as DPXP and
                    ' the gdtFALTAS-based concepts whenever PagoVigencia is "NO".
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicio = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If


                    ' Saca los items de antiguedad a la fecha de reingreso
                    If TRABAJADOR.FechaUltimoMov >= fecha_inicio And TRABAJADOR.FechaUltimoMov <= fecha_fin Then
                        fecha_inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    AusSelect = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + _
                                "') and (fha194>='" + Format(fecha_inicio, "dd/MM/yyyy") + _
                                "' and fha194<='" + Format(fecha_fin, "dd/MM/yyyy") + _
                                "') and (tipo ='C')"
                    AusFilas = gdtAUSENTISMOSc.Select(AusSelect)
                    ' Only Total receives the count; Cap1 keeps whatever it held before. A later
                    ' capture of DIASC therefore reads that earlier Cap1, not this count.
                    num_asis = AusFilas.Length

                    ' obtenemos el numero de dias que gozara de permiso CON sueldo
                    CONCEPTOS("DIASC").Total = num_asis

                End If
            End If
        Catch ex As Exception
            ' Errors are reported with the method name and then swallowed, leaving DIASC.Total at
            ' its previous value when the select fails.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function
#End Region

End Class
