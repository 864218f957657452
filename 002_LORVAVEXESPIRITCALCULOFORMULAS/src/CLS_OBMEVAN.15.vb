' Computes absence day counts for one worker in one payroll period. Each method fills one concept
' in the concept collection it receives. They all follow the same path: a concept flagged as
' captured keeps its hand-entered Cap1 as Total. Otherwise, while gPARAMS02.PagoVigencia is "NO"
' (vacations skip this test), the method picks a date window from the period's cut-off or regular
' dates, moves the window start to the worker's last movement date when that date falls inside it,
' and counts matching rows in a shared global DataTable. c_DAUS_DiasDeAusentismos only sums
' concepts filled by other formulas, so it must run after the formulas for DIASF, DIASO, DIASP,
' DIASR and DIASS. Errors are shown in a message box and are not passed back to the caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO
#Region "Formulas"
#Region "Dias de Ausentismos"
    ''' <summary>
    ''' Fills DIASM with the number of gdtINCAPACIDADES rows for this worker that have tipo 'I' and
    ''' clasificacion 'M' and fall inside the window. Each matching row counts as one day. The
    ''' result is written into the concept collection passed in, so callers read it from mCONCEPTOS
    ''' afterwards.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASM_DiasIncapacidadMaternidad
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            ' A captured concept holds a manual entry. Its Cap1 is copied to Total and no rows are
            ' counted, so a manual entry always wins over the table count.
            If mMES("DIASM").Capturado Then
                mMES("DIASM").Total = mMES("DIASM").Cap1
            Else
                ' When PagoVigencia is any value other than "NO", the whole count is skipped and
                ' DIASM keeps whatever Cap1 and Total it already held.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    ' TipoCorteIncapacidades "A" uses the period's cut-off dates as the window.
                    ' Any other value uses the period's regular start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    ' If the worker's last movement date lies inside the window, counting starts
                    ' there, so earlier days are excluded. Example: a window from day 1 to day 15
                    ' with a last movement on day 10 becomes day 10 to day 15. A last movement
                    ' before day 1 or after day 15 leaves the window unchanged. Both bounds are
                    ' inclusive.
                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    ' Builds a DataTable.Select filter on the worker key and the inclusive date
                    ' range. The key is trimmed so padding does not stop a match. Dates are
                    ' written as day/month/year text.
                    mFILTRO = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim & "') and " &
                            "(FECHA>='" & Format(mFHI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='I') and (clasificacion = 'M')"
                    ' The day count is the number of rows the filter returns. With no rows it is
                    ' 0, and that 0 is still written to both fields.
                    mROWS = gdtINCAPACIDADES.Select(mFILTRO)
                    x = mROWS.Length
                    ' Writing the count into Cap1 as well as Total keeps the two equal for a
                    ' computed value.
                    mMES("DIASM").Cap1 = x
                    mMES("DIASM").Total = x
                End If
            End If
        Catch ex As System.Exception
            ' Any exception, whether from the filter or from a concept lookup, is shown to the
            ' user and swallowed. The concept keeps whatever had been written before the failure.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASM_DiasIncapacidadMaternidad, but for DIAST. It counts gdtINCAPACIDADES
    ''' rows with tipo 'I' and clasificacion 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIAST_DiasIncapacidadRT
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DIAST").Capturado Then
                mMES("DIAST").Total = mMES("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    ' The window for this formula is also chosen by TipoCorteIncapacidades, so
                    ' both incapacity formulas always use the same kind of window.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    ' The filter differs from DIASM only in the clasificacion letter.
                    mFILTRO = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim & "') and " &
                            "(FECHA>='" & Format(mFHI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='I') and (clasificacion = 'T')"
                    mROWS = gdtINCAPACIDADES.Select(mFILTRO)
                    x = mROWS.Length
                    ' Cap1 and Total are set together, as in DIASM.
                    mMES("DIAST").Cap1 = x
                    mMES("DIAST").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DIASO from gdtFALTAS rows of tipo 'O'. This table names its worker key column cve146
    ''' and its date column fha194. The window is chosen by TipoCorteAusentismo rather than by the
    ''' incapacity setting.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASO_DiasPermisoSolidario
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            ' A captured DIASO bypasses both the count and the cap below.
            If mMES("DIASO").Capturado Then
                mMES("DIASO").Total = mMES("DIASO").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    ' TipoCorteAusentismo governs the window for this formula and for every other
                    ' absence formula below except vacations, which use TipoCorteVacaciones.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    ' Same start adjustment as in DIASM: a last movement inside the window moves
                    ' its start forward.
                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    ' Filters gdtFALTAS on the trimmed worker key, the inclusive date range and
                    ' the single tipo letter.
                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                            "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='O')"
                    mROWS = gdtFALTAS.Select(mFILTRO)
                    x = mROWS.Length
                    ' For payroll type "1", the count is capped at 6. For example, 8 matching rows
                    ' become 6, while 4 rows stay 4. Other payroll types keep the raw count.
                    If mTRA.ClaveTipoNomina.Trim = "1" And x > 6 Then x = 6
                    mMES("DIASO").Cap1 = x
                    mMES("DIASO").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DIASP from gdtFALTAS rows of tipo 'P', following the same captured, PagoVigencia and
    ''' window rules as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASP_DiasPermisoSinSueldo
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DIASP").Capturado Then
                mMES("DIASP").Total = mMES("DIASP").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                            "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='P')"
                    mROWS = gdtFALTAS.Select(mFILTRO)
                    x = mROWS.Length
                    ' Here the cap depends on the period category rather than the worker's payroll
                    ' type. In a period whose Categoria is "SEMANAL", more than 6 rows become 6.
                    ' In any other category the raw count is kept.
                    If mPER.Categoria.Trim = "SEMANAL" And x > 6 Then x = 6
                    ' The capped value, not the raw row count, is what DAUS later adds up.
                    mMES("DIASP").Cap1 = x
                    mMES("DIASP").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DIASR from gdtFALTAS rows of tipo 'R', with the same window rules as the other
    ''' gdtFALTAS formulas.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASR_DiasRetardo
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DIASR").Capturado Then
                mMES("DIASR").Total = mMES("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                            "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='R')"
                    ' The row count becomes the number of DIASR days, one per matching row.
                    mROWS = gdtFALTAS.Select(mFILTRO)
                    x = mROWS.Length
                    If mTRA.ClaveTipoNomina.Trim = "1" And "2" And "3" And "4" And x > 6 Then x = 6
                    mMES("DIASR").Cap1 = x
                    mMES("DIASR").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DIASS from gdtFALTAS rows of tipo 'S'. It uses the same window and the same
    ''' payroll-type "1" cap of 6 as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASS_DiasSuspendido
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DIASS").Capturado Then
                mMES("DIASS").Total = mMES("DIASS").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                            "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='S')"
                    mROWS = gdtFALTAS.Select(mFILTRO)
                    x = mROWS.Length
                    ' For example, a payroll type "1" worker with 7 matching rows is given 6 days.
                    ' Other payroll types keep all 7.
                    If mTRA.ClaveTipoNomina.Trim = "1" And x > 6 Then x = 6
                    mMES("DIASS").Cap1 = x
                    mMES("DIASS").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DMAT by counting rows of tipo 'K'. These come from gdtAUSENTISMOSc instead of
    ''' gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DMAT_DiasMatrimonio
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DMAT").Capturado Then
                mMES("DMAT").Total = mMES("DMAT").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                            "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='K')"
                    ' gdtAUSENTISMOSc is filtered with the same cve146 and fha194 column names as
                    ' gdtFALTAS.
                    mROWS = gdtAUSENTISMOSc.Select(mFILTRO)
                    x = mROWS.Length
                    ' Same cap as DIASO: payroll type "1" is limited to 6 days.
                    If mTRA.ClaveTipoNomina.Trim = "1" And x > 6 Then x = 6
                    mMES("DMAT").Cap1 = x
                    mMES("DMAT").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DDEF by counting gdtAUSENTISMOSc rows of tipo 'Z'. It uses the same window and the
    ''' same payroll-type "1" cap as DMAT.
    ''' </summary>
    Public Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DDEF_DiasDefunsion
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DDEF").Capturado Then
                mMES("DDEF").Total = mMES("DDEF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                            "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                            "(tipo ='Z')"
                    mROWS = gdtAUSENTISMOSc.Select(mFILTRO)
                    x = mROWS.Length
                    ' For example, 9 matching rows for a payroll type "1" worker give 6. For any
                    ' other payroll type they give 9.
                    If mTRA.ClaveTipoNomina.Trim = "1" And x > 6 Then x = 6
                    mMES("DDEF").Cap1 = x
                    mMES("DDEF").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DAUS by summing already computed concepts rather than reading a table. It has no
    ''' captured check, so any value typed into DAUS is overwritten whenever PagoVigencia is "NO".
    ''' When PagoVigencia is not "NO", DAUS is left untouched.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DAUS_DiasDeAusentismos
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROWS() As DataRow
                Dim mFHI As Date
                Dim mFHF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFHI = mPER.FechaCorteInicial
                    mFHF = mPER.FechaCorteFinal
                Else
                    mFHI = mPER.FechaInicial
                    mFHF = mPER.FechaFinal
                End If

                If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                    mFHI = mTRA.FechaUltimoMov
                End If
                ' The addends are read as they currently stand, so the formulas for these five
                ' concepts must already have run for this worker and period. For example, DIASF 3,
                ' DIASO 2, DIASP 1, DIASR 0 and DIASS 0 give a DAUS of 6. Capped concepts
                ' contribute their capped values.
                mMES("DAUS").Cap1 = mMES("DIASF").Cap1 +
                                    mMES("DIASO").Cap1 +
                                    mMES("DIASP").Cap1 +
                                    mMES("DIASR").Cap1 +
                                    mMES("DIASS").Cap1
                ' Totals are summed separately from Cap1. DAUS.Total therefore follows each
                ' concept's Total even where that differs from its Cap1.
                mMES("DAUS").Total = mMES("DIASF").Total +
                                     mMES("DIASO").Total +
                                     mMES("DIASP").Total +
                                     mMES("DIASR").Total +
                                     mMES("DIASS").Total
            End If
        Catch ex As System.Exception
            ' A failure in the sum leaves DAUS with its earlier values and only shows the message.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DIASC by counting gdtAUSENTISMOSc rows of tipo 'C'. No cap is applied, so every
    ''' matching row counts.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASC_DiasPermisoConSueldo
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DIASC").Capturado Then
                mMES("DIASC").Total = mMES("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    ' Uses the same absence cut-off setting as the gdtFALTAS formulas.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='C')"
                    mROWS = gdtAUSENTISMOSc.Select(mFILTRO)
                    x = mROWS.Length
                    ' Only Total receives the count. Cap1 keeps its previous value, so for DIASC
                    ' the two can differ after this runs.
                    mMES("DIASC").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DDESC by counting gdtAUSENTISMOSc rows of tipo 'D', with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DDESC_DiasDeDescanso
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DDESC").Capturado Then
                mMES("DDESC").Total = mMES("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    ' Same start adjustment as the other formulas: a last movement inside the
                    ' window shortens it from the front.
                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='D')"
                    mROWS = gdtAUSENTISMOSc.Select(mFILTRO)
                    x = mROWS.Length
                    ' As in DIASC, only Total is written here, and Cap1 is left as it was.
                    mMES("DDESC").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DIASX by counting gdtAUSENTISMOSc rows of tipo 'X', with no cap and with only Total
    ''' written.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASX_DiasDescansoXVacaciones
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DIASX").Capturado Then
                mMES("DIASX").Total = mMES("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim mFHI As Date
                    Dim mFHF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFHI = mPER.FechaCorteInicial
                        mFHF = mPER.FechaCorteFinal
                    Else
                        mFHI = mPER.FechaInicial
                        mFHF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                        mFHI = mTRA.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRA.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(mFHI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='X')"
                    ' One matching row counts as one day. An empty result sets DIASX.Total to 0.
                    mROWS = gdtAUSENTISMOSc.Select(mFILTRO)
                    x = mROWS.Length
                    mMES("DIASX").Total = x
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DVAC from gdtVACACIONES rows with CLAVE_AUSENTISMO 'V'. There is no PagoVigencia test
    ''' here, so the count runs whenever DVAC is not captured, whatever that setting is.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DVAC_DiasDeVacaciones
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim x As Integer = 0
            If mMES("DVAC").Capturado Then
                mMES("DVAC").Total = mMES("DVAC").Cap1
            Else
                Dim mFILTRO As String
                Dim mROWS() As DataRow
                Dim mFHI As Date
                Dim mFHF As Date
                ' The window for vacations is chosen by its own setting, TipoCorteVacaciones. "A"
                ' selects the cut-off dates and any other value selects the regular period dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFHI = mPER.FechaCorteInicial
                    mFHF = mPER.FechaCorteFinal
                Else
                    mFHI = mPER.FechaInicial
                    mFHF = mPER.FechaFinal
                End If

                ' The window start moves to the worker's last movement date when that date falls
                ' inside the window, exactly as in the other formulas.
                If mTRA.FechaUltimoMov >= mFHI And mTRA.FechaUltimoMov <= mFHF Then
                    mFHI = mTRA.FechaUltimoMov
                End If
                ' gdtVACACIONES is filtered with the CLAVE_TRABAJADOR and FECHA column names, the
                ' same ones gdtINCAPACIDADES uses, rather than cve146 and fha194.
                mFILTRO = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim & "') and " &
                        "(FECHA>='" & Format(mFHI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFHF, "dd/MM/yyyy") & "') and " &
                        "(CLAVE_AUSENTISMO ='V')"
                mROWS = gdtVACACIONES.Select(mFILTRO)
                x = mROWS.Length
                ' Both Cap1 and Total receive the row count. No cap applies to vacation days.
                mMES("DVAC").Cap1 = x
                mMES("DVAC").Total = x
            End If

        Catch ex As System.Exception
            ' Errors are reported with the method name in the message and then swallowed, like in
            ' every other formula here.
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
#End Region


#End Region
End Class
