' Works out per-worker payroll concept values for one period and writes them into the passed
' concept collection, keyed by text codes, through each entry's Cap1 and Total. One group of
' methods adjusts the final pay. It loads an overdraft amount and moves the fractional part of the
' net pay (TOTA for cash workers, CHEQ otherwise) into deductions (DEDU), either by truncation
' (AJUS) or by rounding (REDO). The other group counts absence days by filtering the shared global
' tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES for the worker within a date window
' chosen by gPARAMS02 settings. DAUS then adds five of those counts together, so it must run after
' them. Errors are shown in a message box and not passed on, so the caller keeps running with
' whatever values were written before the failure.
Imports LORVAVEX.ESPIRIT.CONEXION
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.DATOS

Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

#Region "conceptos"
    ''' <summary>
    ''' Fills concept "99" from CLS_CONCEPTO.GetSobreGiro and copies that amount into Total. Like
    ''' every method here it declares no return type and returns nothing; its only output is the
    ''' change to the concept collection.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave resolve to the period,
                        ' not the worker, which is why the worker key is written out in full as
                        ' mTRABAJADOR.Clave.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            Catch ex As Exception
                ' A missing "99" entry or a failing lookup lands here; the message is shown and
                ' swallowed, so Cap1 and Total keep their earlier values.
                MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Cuts the worker's net pay down to a whole number, carrying in AJUSTE_anterior, and books the
    ''' removed fraction as concept AJUS, which is also added to DEDU. It uses the same cash or
    ''' non-cash split as REDO but is not limited to cash workers.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Dim xTOTAL As Int32
            Try
                ' The pay type is trimmed and upper-cased before comparing, so " efectivo " counts
                ' as cash; any other value, including an empty one, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. For example, TOTA 1234.56
                    ' plus AJUSTE_anterior 0.30 gives 1234.86, which truncates to 1234; for -5.40
                    ' the result is -5, not -6. CInt into Int32 throws on sums beyond about 2.1
                    ' billion, and that error goes to the catch.
                    xTOTAL = CInt(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    ' AJUS gets exactly the fraction that was cut off: 1234.86 - 1234 = 0.86. For
                    ' a negative sum such as -5.40 it gets -0.40.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - xTOTAL
                    .Item("TOTA").Total = xTOTAL
                    ' After this step, net plus DEDU equals the old net plus the old DEDU plus
                    ' AJUSTE_anterior, because the amount removed from the net is added back as a
                    ' deduction.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same steps on CHEQ for workers not paid in cash; TOTA is left untouched on
                    ' this path.
                    xTOTAL = CInt(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - xTOTAL
                    .Item("CHEQ").Total = xTOTAL
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If

            Catch ex As Exception
                ' If the error happens partway through, the writes already made to AJUS, TOTA or
                ' CHEQ stay in place and DEDU may not include the adjustment.
                MessageBox.Show("d_AJUS_AJUSTES_ : " + ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Rounds a cash worker's TOTA to the nearest whole unit and records the signed difference as
    ''' concept REDO, which is also added to DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Dim xRedondeo, xTOTAL As Double
            Try
                ' Workers not paid in cash skip everything, so REDO, TOTA and DEDU keep whatever
                ' values they already had.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no rounding mode uses banker's rounding, so halves go to the
                    ' even number: 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    xTOTAL = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative. For example, 1234.37 gives 0.37, while
                    ' 1234.62 rounds up to 1235 and gives -0.38.
                    xRedondeo = (.Item("TOTA").Total - xTOTAL)
                    ' Rounding the Double difference to two decimals keeps tiny subtraction noise
                    ' out of REDO and DEDU.
                    xRedondeo = Math.Round(xRedondeo, 2)
                    .Item("REDO").Total = xRedondeo
                    .Item("TOTA").Total = xTOTAL
                    ' If TOTA is already a whole number, for example after AJUS has run for the
                    ' same cash worker, REDO comes out as 0 and DEDU does not change.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            Catch ex As Exception
                MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
            End Try
        End With
    End Function
#End Region

#Region "Ausentismos"
    ''' <summary>
    ''' Counts unjustified-absence rows (tipo 'F') in gdtFALTAS for the worker inside the period
    ''' window and stores the count as DIASF. The other absence counters below follow this same
    ''' outline, changing only the concept, the table, the type code and the cap.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        ' A captured entry takes priority: Total is copied from the hand-entered
                        ' Cap1, and the tables are not read at all.
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            ' When PagoVigencia is anything other than "NO", nothing is written,
                            ' so DIASF keeps the values it already had.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                                ' other value selects its normal start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                ' If the worker's last movement date falls inside the window,
                                ' counting starts from that date. For example, a window from the
                                ' 1st to the 15th with a movement on the 10th counts only the 10th
                                ' to the 15th; a date outside the window leaves the start
                                ' unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' Both date bounds are inclusive and written as day/month/year
                                ' text in quotes. The worker key is trimmed to match the stored
                                ' key.
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='F')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtFALTAS.Select(mFILTRO)
                                ' The number of matching rows becomes the day count; when no row
                                ' matches, the count is 0 and 0 is still written.
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                ' Cap1 and Total both receive the count after the cap, for example
                                ' 8 rows on payroll type "1" become 6, so DAUS adds up matching
                                ' values from either field.
                                .Item("DIASF").Cap1 = xTOTAL
                                .Item("DIASF").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts paternity-leave rows (tipo 'PP') from gdtAUSENTISMOSc into DPXP. Unlike the other
    ''' counters, it has no PagoVigencia check and no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DPXP").Capturado Then
                            .Item("DPXP").Total = .Item("DPXP").Cap1
                        Else
                            ' With no PagoVigencia check, a concept that is not captured is always
                            ' recalculated here, even when other counters leave their values
                            ' unchanged.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                            Else
                                xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                            Dim mFILTRO As String
                            mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='PP')" 'con filtro al DataSet
                            ' This reads gdtAUSENTISMOSc, not gdtFALTAS, but uses the same cve146
                            ' and fha194 columns. The count is stored with no upper limit.
                            Dim mROWS() As DataRow = gdtAUSENTISMOSc.Select(mFILTRO)
                            xTOTAL = mROWS.Length

                            .Item("DPXP").Cap1 = xTOTAL
                            .Item("DPXP").Total = xTOTAL
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts incapacity rows from gdtINCAPACIDADES with tipo 'I' and clasificacion 'E' into
    ''' DINCAP. It applies the same capture priority, PagoVigencia check and 6-day cap as DIASF.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Incapacity counters pick their window from
                                ' TipoCorteIncapacidades, which is set separately from the absence
                                ' cut-off setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' The incapacity table uses CLAVE_TRABAJADOR and FECHA as column
                                ' names, not cve146 and fha194, and filters on clasificacion as
                                ' well as tipo.
                                mFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(xFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtINCAPACIDADES.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DINCAP").Cap1 = xTOTAL
                                .Item("DINCAP").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Same as DINCAP, but it counts rows with clasificacion 'M' into DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DIASM").Capturado Then
                            .Item("DIASM").Total = .Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' Only the clasificacion value differs from the DINCAP filter.
                                mFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(xFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtINCAPACIDADES.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DIASM").Cap1 = xTOTAL
                                .Item("DIASM").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Same as DINCAP, but it counts rows with clasificacion 'T' into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DIAST").Capturado Then
                            .Item("DIAST").Total = .Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' Only the clasificacion value differs from the DINCAP filter.
                                mFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(xFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtINCAPACIDADES.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DIAST").Cap1 = xTOTAL
                                .Item("DIAST").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts rows with tipo 'O' in gdtFALTAS into DIASO, following the DIASF outline: capture
    ''' priority, PagoVigencia check, absence window and 6-day cap.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DIASO").Capturado Then
                            .Item("DIASO").Total = .Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' Only the tipo code differs from the DIASF filter.
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='O')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtFALTAS.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DIASO").Cap1 = xTOTAL
                                .Item("DIASO").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts rows with tipo 'P' in gdtFALTAS into DIASP, following the DIASF outline.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DIASP").Capturado Then
                            .Item("DIASP").Total = .Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' 'P' matches only that single letter, so paternity rows stored as
                                ' 'PP' are not counted here.
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='P')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtFALTAS.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DIASP").Cap1 = xTOTAL
                                .Item("DIASP").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts rows with tipo 'R' in gdtFALTAS into DIASR, following the DIASF outline.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DIASR").Capturado Then
                            .Item("DIASR").Total = .Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' Only the tipo code differs from the DIASF filter.
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='R')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtFALTAS.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DIASR").Cap1 = xTOTAL
                                .Item("DIASR").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Counts rows with tipo 'S' in gdtFALTAS into DIASS, following the DIASF outline.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date
                        Dim xTOTAL As Integer = 0
                        If .Item("DIASS").Capturado Then
                            .Item("DIASS").Total = .Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                                Else
                                    xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                                Dim mFILTRO As String
                                ' Only the tipo code differs from the DIASF filter.
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFF, "dd/MM/yyyy") & "') and (tipo ='S')" 'con filtro al DataSet
                                Dim mROWS() As DataRow = gdtFALTAS.Select(mFILTRO)
                                xTOTAL = mROWS.Length
                                'Si es quincenal y mas de 6 dias se queda en 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then xTOTAL = 6
                                .Item("DIASS").Cap1 = xTOTAL
                                .Item("DIASS").Total = xTOTAL
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Adds the DIASF, DIASO, DIASP, DIASR and DIASS values into DAUS without reading any table.
    ''' Those five methods must run first, or DAUS adds up values left from before.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim xFI As Date, xFF As Date, xTOTAL As Integer = 0
                        ' When PagoVigencia is not "NO", DAUS is not touched, matching the five
                        ' counters, which also skip their work in that case.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                xFI = mPERIODO.FechaCorteInicial : xFF = mPERIODO.FechaCorteFinal
                            Else
                                xFI = mPERIODO.FechaInicial : xFF = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= xFI And mTRABAJADOR.FechaUltimoMov <= xFF Then xFI = mTRABAJADOR.FechaUltimoMov
                            ' The Cap1 sum includes hand-captured values, because a captured
                            ' concept keeps its entry in Cap1.
                            .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + _
                                                                .Item("DIASO").Cap1 + _
                                                                .Item("DIASP").Cap1 + _
                                                                .Item("DIASR").Cap1 + _
                                                                .Item("DIASS").Cap1
                            ' The Total sum leaves out DPXP and the incapacity counts (DINCAP,
                            ' DIASM, DIAST). For example, F=2, O=0, P=1, R=3, S=0 gives DAUS = 6.
                            .Item("DAUS").Total = .Item("DIASF").Total + _
                                                                .Item("DIASO").Total + _
                                                                .Item("DIASP").Total + _
                                                                .Item("DIASR").Total + _
                                                                .Item("DIASS").Total
                        End If
                    Catch ex As Exception
                        ' A missing key among the five concepts ends up here, and DAUS keeps
                        ' whatever it held before.
                        MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

#End Region

End Class
