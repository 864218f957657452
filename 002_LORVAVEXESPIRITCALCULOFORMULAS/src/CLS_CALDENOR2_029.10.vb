' Computes day-count payroll concepts for one worker in one period and writes them into the shared
' concept collection, keyed by codes such as DIAST, DVAC, DNOM or 49. Each per-type method counts
' rows in a global absence, incapacity or vacation table whose date lies in a window. The window
' comes from the period and is moved forward to the worker's last movement date when that date
' falls inside it. Some counts are then capped by payroll category. The aggregate methods read
' Total and Cap1 values set earlier, so the per-type counts must run before
' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina, and DNOM before c_49_PREVISION_SOCIAL_. Every
' method returns Nothing, so results live only in the collection, and errors are shown in a
' message box and swallowed.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CALDENOR2_029 : Implements I_FORMULARIO
    ''' <summary>
    ''' Counts incapacity rows of classification T for the worker and stores the count in DIAST. A
    ''' captured DIAST keeps its entered Cap1 as Total. Otherwise, only when PagoVigencia is "NO",
    ''' rows of gdtINCAPACIDADES in the window are counted, capped, and written to both Cap1 and
    ''' Total.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            ' A captured concept wins over any calculation: Total mirrors the entered Cap1 and no
            ' table is read.
            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else
                ' Counting runs only when PagoVigencia is "NO"; any other value takes the Else
                ' branch and returns early with DIAST untouched.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    ' TipoCorteIncapacidades "A" selects the period's cut dates instead of its own
                    ' start and end dates; any other value falls back to the period dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    ' When the last movement falls inside the window, days before it are excluded.
                    ' For example, with a window from day 1 to day 15 and a last movement on day
                    ' 10, only days 10 to 15 are counted. A movement outside the window leaves the
                    ' window unchanged.
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(FECHA>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "FECHA<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and " & _
                                "(clasificacion = 'T')"
                    rows = gdtINCAPACIDADES.Select(lCriterio)
                    ' Each matching row counts as one day, so no rows give 0 and two rows for the
                    ' same date count as 2.
                    LDias = rows.Length
                    ' Periods whose category starts with S are capped at 6 days: 8 matching rows
                    ' yield 6, while 4 stay 4.
                    If Mid(NOMINA.Categoria, 1, 1) = "S" And LDias > 6 Then LDias = 6
                    ' Category Q is capped at 15 only for workers with CategoriaFactor C when
                    ' PagoConfianza is on; other Q workers keep the raw count, so 18 rows stay 18.
                    If Mid(NOMINA.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And LDias > 15 Then LDias = 15
                    ' Cap1 is written as well as Total, so code that reads either value sees the
                    ' computed count.
                    CONCEPTOS("DIAST").Cap1 = LDias
                    CONCEPTOS("DIAST").Total = LDias
                Else
                    ' Exits without touching DIAST; because the other paths also end without a
                    ' value, callers always get Nothing and must read the result from the
                    ' collection.
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            ' Any exception is only reported, so the calculation goes on with whatever DIAST held
            ' when the error occurred.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
#Region "-------------------------------------------------- DIAS DE AUSENTISMO ---------------------------------------------------"
    ''' <summary>
    ''' Counts tipo O rows of gdtFALTAS into DIASO. It follows the same captured, PagoVigencia and
    ''' window rules as c_DIAST_DiasIncapacidadRT, but it uses the ausentismo cut setting and a
    ''' different cap.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    ' All gdtFALTAS and gdtAUSENTISMOSc counts share TipoCorteAusentismo, so
                    ' changing it moves the window for DIASO, DIASP, DIASR, DIASS, DIASC, DDESC
                    ' and DIASX together.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    ' gdtFALTAS uses cve146 for the worker key and fha194 for the date, unlike the
                    ' incapacity and vacation tables.
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='O')"
                    ' DIASO, DIASP, DIASR and DIASS all read this table; only the tipo letter in
                    ' the filter differs.
                    rows = gdtFALTAS.Select(lCriterio)
                    LDias = rows.Length
                    ' The cap depends on the worker's trimmed ClaveTipoNomina, not on the period
                    ' category: key "1" limits the count to 6, so 7 rows become 6, and any other
                    ' key leaves it uncapped.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And LDias > 6 Then LDias = 6
                    CONCEPTOS("DIASO").Cap1 = LDias
                    CONCEPTOS("DIASO").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSinSueldo's sibling c_DIASO_DiasPermisoSolidario, except the rows
    ''' counted have tipo P and the result goes to DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='P')"
                    rows = gdtFALTAS.Select(lCriterio)
                    LDias = rows.Length

                    ' The same 6-day cap for ClaveTipoNomina "1" applies as in the other gdtFALTAS
                    ' counts.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And LDias > 6 Then LDias = 6
                    CONCEPTOS("DIASP").Cap1 = LDias
                    CONCEPTOS("DIASP").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo R rows of gdtFALTAS into DIASR, with the same window, cap and captured handling
    ''' as c_DIASO_DiasPermisoSolidario; each row counts as one whole day.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='R')"
                    rows = gdtFALTAS.Select(lCriterio)
                    LDias = rows.Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And LDias > 6 Then LDias = 6
                    CONCEPTOS("DIASR").Cap1 = LDias
                    CONCEPTOS("DIASR").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo S rows of gdtFALTAS into DIASS, under the same rules as the other gdtFALTAS
    ''' counts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='S')"
                    rows = gdtFALTAS.Select(lCriterio)
                    LDias = rows.Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And LDias > 6 Then LDias = 6
                    CONCEPTOS("DIASS").Cap1 = LDias
                    CONCEPTOS("DIASS").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums five absence concepts into DAUS. It has no captured check, so whenever PagoVigencia is
    ''' "NO" any value entered for DAUS is overwritten.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim lCriterio As String
                Dim rows() As DataRow
                Dim FECHA_INI As Date
                Dim FECHA_FIN As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INI = NOMINA.FechaCorteInicial
                    FECHA_FIN = NOMINA.FechaCorteFinal
                Else
                    FECHA_INI = NOMINA.FechaInicial
                    FECHA_FIN = NOMINA.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                    FECHA_INI = TRABAJADOR.FechaUltimoMov
                End If
                ' The sum reads DIASF, DIASO, DIASP, DIASR and DIASS as they stand, so those must
                ' be computed first; with counts 1, 0, 2, 0 and 0, DAUS gets 3. Cap1 and Total are
                ' summed separately, so each keeps its own source values.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo C rows of gdtAUSENTISMOSc. Unlike the gdtFALTAS counts, it applies no cap and
    ''' sets only Total, leaving Cap1 as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='C')"
                    rows = gdtAUSENTISMOSc.Select(lCriterio)
                    LDias = rows.Length
                    ' c_DNOM_DiasDeNomina subtracts this Total directly from the days to pay when
                    ' PagoVigencia is "NO".
                    CONCEPTOS("DIASC").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo D rows of gdtAUSENTISMOSc into DDESC.Total, with no cap and Cap1 untouched,
    ''' under the same captured, PagoVigencia and window rules.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='D')"
                    rows = gdtAUSENTISMOSc.Select(lCriterio)
                    LDias = rows.Length
                    CONCEPTOS("DDESC").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo X rows of gdtAUSENTISMOSc into DIASX.Total, in the same way as
    ''' c_DDESC_DiasDeDescanso.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lCriterio As String
                    Dim rows() As DataRow
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = NOMINA.FechaCorteInicial
                        FECHA_FIN = NOMINA.FechaCorteFinal
                    Else
                        FECHA_INI = NOMINA.FechaInicial
                        FECHA_FIN = NOMINA.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRABAJADOR.FechaUltimoMov
                    End If
                    lCriterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                                "(fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='X')"
                    rows = gdtAUSENTISMOSc.Select(lCriterio)
                    LDias = rows.Length
                    CONCEPTOS("DIASX").Total = LDias
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function
#End Region
#Region "------------------------------------------------------ DIAS VACACIONES -----------------------------------------------------"
    ''' <summary>
    ''' Counts vacation rows into DVAC.Total. It has no PagoVigencia check, so it runs in both
    ''' payment modes, and it takes its window from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NOMINA As CLS_PERIODO = mPERIODO
            Dim LDias As Integer = 0
            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                Dim lCriterio As String
                Dim rows() As DataRow
                Dim FECHA_INI As Date
                Dim FECHA_FIN As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FECHA_INI = NOMINA.FechaCorteInicial
                    FECHA_FIN = NOMINA.FechaCorteFinal
                Else
                    FECHA_INI = NOMINA.FechaInicial
                    FECHA_FIN = NOMINA.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= FECHA_INI And TRABAJADOR.FechaUltimoMov <= FECHA_FIN Then
                    FECHA_INI = TRABAJADOR.FechaUltimoMov
                End If
                ' gdtVACACIONES is filtered by CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO V, and
                ' the count is not capped.
                lCriterio = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "')" & " and " & _
                        "(FECHA>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and " & _
                        "FECHA<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                        "(CLAVE_AUSENTISMO ='V')"
                rows = gdtVACACIONES.Select(lCriterio)
                LDias = rows.Length
                ' Only Total is set; c_DNOM_DiasDeNomina subtracts it from the worked days in both
                ' payment modes.
                CONCEPTOS("DVAC").Total = LDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function
#End Region
#Region "-------------------------------------------------- DIAS DE NOMINA -------------------------------------------------------"
    ''' <summary>
    ''' Works out the days to pay in DNOM. A captured DNOM or DVIG is taken as it is. Otherwise the
    ''' result depends on PagoVigencia, and in the "NO" mode the method also rebuilds DAUS and
    ''' copies each Total into Cap1 for eight absence concepts. It must run after DVAC, DIASC, SEPD
    ''' and every absence count it reads.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim NOMINA As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim LOtrosDias As Double = 0
        Dim LFaltasIncapacidades As Double = 0
        Dim LDias2 As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            NOMINA = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM is also copied into DVIG.Total, so both concepts report the same
            ' days.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                ' A captured DVIG supplies DNOM through its Total, which this method does not
                ' recompute.
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In "SI" mode only vacations are taken off. LOtrosDias and
                        ' LFaltasIncapacidades are still 0 here, so the result is DiasTrabajados
                        ' minus DVAC plus SEPD, for example 15 - 3 + 1 = 13.
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        LDias2 = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = LDias2 - (LOtrosDias + LFaltasIncapacidades) + CONCEPTOS("SEPD").Total
                    Else
                        ' In the other mode SEPD is added first, then vacation and DIASC days are
                        ' taken off, and absences are removed later through DAUS.
                        LDias2 = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        LOtrosDias = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        LFaltasIncapacidades = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = LDias2 - LOtrosDias
                        ' This clamp happens before DAUS is subtracted. With 15 worked days, 20
                        ' vacation days and 2 absences, the value goes to -5, then 0, then -2, and
                        ' the final clamp brings it back to 0.
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                        ' Cap1 of each absence concept is replaced by its Total, so any entered
                        ' Cap1 that differed is lost from here on.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' DAUS is rebuilt over eight concepts, adding DINCAP and DIASM to the five
                        ' summed by c_DAUS_DiasDeAusentismos, so this value replaces that method's
                        ' result.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Example: 15 worked days, SEPD 0, DVAC 3, DIASC 0 and DAUS 2 give 15 - 3
                        ' - 2 = 10 days to pay.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' This clamp covers every branch, including captured values, so DNOM never ends
            ' negative when no exception occurs.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            ' The worker key is added to the message so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Adds the totals of listed perception concepts into concept 49 and mirrors the result into
    ''' EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LSalarioSMxDia, LSuma As Double, LTotal As Object
        Dim LI As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ' LI is an Integer, so the Double sum of DNOM and DPEND is rounded on assignment;
            ' under round-half-to-even, 14.5 becomes 14.
            LI = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ' AplicaUma "SI" on concept 49 selects the daily UMA; any other value selects
            ' SalarioMinimoDf.
            LSalarioSMxDia = IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            LSuma = LSalarioSMxDia * LI
            LSuma = Decimal.Truncate(LSuma)
            ' Each concept in the collection is tested against the ConceptosPrevisionSocial list,
            ' and only those with TipoConcepto P are added.
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Commas are put on both sides of the key and of the list, blanks removed, so
                ' only a whole key in ConceptosPrevisionSocial matches.
                Dim texto As String = "," + oConcepto.Clave.Trim + ","
                ' InStr returns the match position, which And combines with the type test, so a
                ' key found at any position with type P passes. With the list "A1, B2", concept B2
                ' of type P adds its Total, while B of type P and A1 of another type add nothing.
                If InStr("," + Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") + ",", texto) And oConcepto.TipoConcepto.Trim = "P" Then
                    ' 49.Total is not reset first, so the sums add to whatever value it held on
                    ' entry.
                    CONCEPTOS("49").Total += oConcepto.Total
                End If
            Next
            ' EX49 receives the same amount as 49.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones. It writes the same
    ''' concept as c_DVAC_DiasDeVacaciones, so when both run, the later write is the one kept.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim LDias As Integer = 0
        Dim LAntig As Integer

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim NOMINA As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        ' ============= Días de vacaciones ====================================
        Try
            TRABAJADOR = mTRABAJADOR
            NOMINA = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DVAC").Capturado Then
                ' A captured Cap1 of 0 is ignored, and DVAC.Total keeps its previous value rather
                ' than becoming 0.
                If CONCEPTOS("DVAC").Cap1 <> 0 Then CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                LDias = TRABAJADOR.DiasVacaciones
                ' Likewise, 0 or negative vacation days leave DVAC.Total unchanged, while 5 sets
                ' it to 5.
                If LDias > 0 Then CONCEPTOS("DVAC").Total = LDias
            End If
        Catch ex As Exception
            ' The message text differs from the method name, so search for the text as written
            ' when tracing this error.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function
End Class
