' Counts, for one worker and one payroll period, days of paternity leave, incapacities by
' classification, permissions, tardiness, suspensions, special permits and rest days, and stores
' each count in a named concept of the concept collection. Most methods honour a manually captured
' value first: when Capturado is set, Total copies Cap1. Otherwise they pick a date window from
' the period's cut-off or ordinary dates and push its start forward to the worker's last movement
' date when that date lies inside it. They then filter a global DataTable by worker key, date
' range and type code, and take the number of matching rows as the day count. Results are written
' into the concepts, not returned: each function is declared As Object but has no Return, so
' callers get Nothing, and the DAUS method only adds up DIASF, DIASO, DIASP, DIASR and DIASS, so
' it must run after those are filled.
Imports LORVAVEX.Nomina

Partial Public Class CLS_CRYSTAL_SYTEFEN : Implements I_FORMULARIO

#Region "Dias de Ausentismo o Incapacidad"

    ''' <summary>
    ''' Counts rows of type 'PP' in the global absence table for the worker inside the chosen window
    ''' and stores the count in DPXP's Cap1 and Total. Unlike the other table counters here it does
    ''' not check PagoVigencia, so it computes regardless of that parameter.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Busca dias de permiso paternidad para el trabajador                  
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()

            ' A manually captured DPXP keeps its Cap1 and only copies it into Total; no table is
            ' read in that case.
            If _CONCEPTOS.Item("DPXP").Capturado Then
                _CONCEPTOS.Item("DPXP").Total = _CONCEPTOS.Item("DPXP").Cap1
            Else

                '-- Checa si se toma el corte de nomina o no
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ' TipoCorteAusentismo = 'A' selects the period's cut-off dates as the window;
                    ' any other value uses the period's own start and end dates.
                    wINICIO = _PERIODO.FechaCorteInicial
                    wFIN = _PERIODO.FechaCorteFinal
                Else
                    wINICIO = _PERIODO.FechaInicial
                    wFIN = _PERIODO.FechaFinal
                End If

                '-- Checa la fecha de ultimo movimiento del trabajador
                '-- en base a ella determina la fecha inicial de calculo de IMSS
                If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                    ' Moves the window start to the worker's last movement date when it falls
                    ' inside the window, so earlier rows are not counted. Example: window 01/03 to
                    ' 15/03 and last movement 08/03 gives 08/03 to 15/03, and a row dated 05/03 is
                    ' excluded; a last movement of 20/02 leaves 01/03 unchanged. VB's And
                    ' evaluates both comparisons.
                    wINICIO = _TRABAJADOR.FechaUltimoMov
                End If

                ' Both bounds are inclusive and written as dd/MM/yyyy text; the worker key is
                ' trimmed before being embedded between quotes.
                cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                            & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                            & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='PP')"

                ' DataTable.Select returns an empty array when nothing matches, so cantidad
                ' becomes 0 and the concept is set to zero rather than left as it was.
                _DAUSENTIAMIENTO = MOD_TABLAS.gdtAUSENTISMOSc.Select(cFiltro)
                ' Each matching row counts as one day, so two rows on the same date count as two.
                cantidad = _DAUSENTIAMIENTO.Length
                _CONCEPTOS.Item("DPXP").Cap1 = cantidad
                _CONCEPTOS.Item("DPXP").Total = cantidad

            End If

        Catch ex As Exception
            ' Any failure, including one from a concept lookup or the Select filter, is shown to
            ' the user and not rethrown; the caller continues with whatever the concept already
            ' held.
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity rows of type 'I' with classification 'E' for the worker in the chosen
    ''' window, caps the count by period category, and stores it in DINCAP's Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            ' A captured DINCAP bypasses both the PagoVigencia check and the caps below: Total
            ' copies Cap1 as entered.
            If _CONCEPTOS.Item("DINCAP").Capturado Then
                _CONCEPTOS.Item("DINCAP").Total = _CONCEPTOS.Item("DINCAP").Cap1
            Else
                ' The count is computed only when PagoVigencia is 'NO'; with any other value a
                ' non-captured DINCAP is not written by this method.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Incapacities use their own cut-off switch, TipoCorteIncapacidades, separate
                    ' from the one used for absences.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If
                    ' The incapacity table is filtered on CLAVE_TRABAJADOR and FECHA instead of
                    ' the cve146 and fha194 columns of the absence tables; both date bounds are
                    ' inclusive.
                    cFiltro = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim & "') and " _
                              & "(FECHA>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                              & " and FECHA<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    ' Each matching row counts as one incapacity day before the caps below are
                    ' applied.
                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtINCAPACIDADES.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    ' Periods whose Categoria starts with 'S' allow at most 6 days: 8 matching
                    ' rows give 6, while 4 rows stay 4. An empty Categoria makes Mid return an
                    ' empty string, so neither cap applies.
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And cantidad > 6 Then cantidad = 6
                    ' Periods starting with 'Q' cap at 15 only when the worker's CategoriaFactor
                    ' is 'C' and PagoConfianza is true: 17 rows give 15, while the same 17 rows
                    ' for a worker with another factor stay 17.
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And cantidad > 15 Then cantidad = 15
                    ' Cap1 is overwritten with the computed count as well as Total, so both hold
                    ' the same capped value afterwards.
                    _CONCEPTOS.Item("DINCAP").Cap1 = cantidad
                    _CONCEPTOS.Item("DINCAP").Total = cantidad
                End If
            End If
        Catch ex As Exception
            ' Errors are reported by message and swallowed, so DINCAP may be unset or set in Cap1
            ' only after a failure.
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the DINCAP counter but for classification 'M', writing DIASM; the 6-day
    ''' and 15-day caps apply in the same way.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DIASM").Capturado Then
                _CONCEPTOS.Item("DIASM").Total = _CONCEPTOS.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If
                    cFiltro = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim & "') and " _
                         & "(FECHA>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                         & " and FECHA<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtINCAPACIDADES.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And cantidad > 6 Then cantidad = 6
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And cantidad > 15 Then cantidad = 15
                    _CONCEPTOS.Item("DIASM").Cap1 = cantidad
                    _CONCEPTOS.Item("DIASM").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the DINCAP counter for classification 'T', writing DIAST with the same
    ''' category caps.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DIAST").Capturado Then
                _CONCEPTOS.Item("DIAST").Total = _CONCEPTOS.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If
                    cFiltro = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim & "') and " _
                               & "(FECHA>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                               & " and FECHA<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtINCAPACIDADES.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And cantidad > 6 Then cantidad = 6
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And cantidad > 15 Then cantidad = 15
                    _CONCEPTOS.Item("DIAST").Cap1 = cantidad
                    _CONCEPTOS.Item("DIAST").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'O' in the global faltas table over the absence window, caps the count
    ''' at 6 for payroll type '1', and stores it in DIASO's Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()

            If _CONCEPTOS.Item("DIASO").Capturado Then
                _CONCEPTOS.Item("DIASO").Total = _CONCEPTOS.Item("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Checa si se toma el corte de nomina o no
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If

                    '-- Checa la fecha de ultimo movimiento del trabajador
                    '-- en base a ella determina la fecha inicial de calculo de IMSS
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If

                    cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                                & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='O')"

                    ' This counter and the DIASP, DIASR and DIASS counters read
                    ' MOD_TABLAS.gdtFALTAS, while DPXP, DIASC and DDESC read gdtAUSENTISMOSc with
                    ' the same filter columns.
                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtFALTAS.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    ' The cap depends on the worker's payroll type key rather than the period
                    ' category: ClaveTipoNomina '1' with 9 rows gives 6; any other key keeps 9.
                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                    _CONCEPTOS.Item("DIASO").Cap1 = cantidad
                    _CONCEPTOS.Item("DIASO").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same window and filter as the DIASO counter for type 'P', writing DIASP with the same 6-day
    ''' cap for payroll type '1'.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DIASP").Capturado Then
                _CONCEPTOS.Item("DIASP").Total = _CONCEPTOS.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Checa si se toma el corte de nomina o no
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If
                    '-- Checa la fecha de ultimo movimiento del trabajador
                    '-- en base a ella determina la fecha inicial de calculo de IMSS
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If

                    cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                                & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='P')"

                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtFALTAS.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                    _CONCEPTOS.Item("DIASP").Cap1 = cantidad
                    _CONCEPTOS.Item("DIASP").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure for type 'R', writing DIASR; each row still counts as one unit and the
    ''' payroll type '1' cap applies.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DIASR").Capturado Then
                _CONCEPTOS.Item("DIASR").Total = _CONCEPTOS.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Checa si se toma el corte de nomina o no
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If

                    '-- Checa la fecha de ultimo movimiento del trabajador
                    '-- en base a ella determina la fecha inicial de calculo de IMSS
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If
                    cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                                    & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                                    & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='R')"
                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtFALTAS.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                    _CONCEPTOS.Item("DIASR").Cap1 = cantidad
                    _CONCEPTOS.Item("DIASR").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure for type 'S', writing DIASS with the same 6-day cap for payroll type '1'.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DIASS").Capturado Then
                _CONCEPTOS.Item("DIASS").Total = _CONCEPTOS.Item("DIASS").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Checa si se toma el corte de nomina o no
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If

                    '-- Checa la fecha de ultimo movimiento del trabajador
                    '-- en base a ella determina la fecha inicial de calculo de IMSS
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If

                    cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                                & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='S')"

                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtFALTAS.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length

                    If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then cantidad = 6
                    _CONCEPTOS.Item("DIASS").Cap1 = cantidad
                    _CONCEPTOS.Item("DIASS").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Aggregates absence concepts into DAUS instead of querying a table, and only when
    ''' PagoVigencia is 'NO'. There is no Capturado check, so any manual DAUS value is overwritten
    ''' whenever that parameter is 'NO'.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If gPARAMS02.PagoVigencia = "NO" Then
                '-- Checa si se toma el corte de nomina o no
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    wINICIO = _PERIODO.FechaCorteInicial
                    wFIN = _PERIODO.FechaCorteFinal
                Else
                    wINICIO = _PERIODO.FechaInicial
                    wFIN = _PERIODO.FechaFinal
                End If

                '-- Checa la fecha de ultimo movimiento del trabajador
                '-- en base a ella determina la fecha inicial de calculo de IMSS
                If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                    wINICIO = _TRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately, so DIASF, DIASO, DIASP, DIASR and DIASS
                ' must already hold this worker's values for the period; otherwise whatever they
                ' held before is added. Example: Totals 1, 0, 2, 3 and 0 give a DAUS Total of 6.
                _CONCEPTOS.Item("DAUS").Cap1 = _CONCEPTOS.Item("DIASF").Cap1 + _CONCEPTOS.Item("DIASO").Cap1 + _CONCEPTOS.Item("DIASP").Cap1 + _CONCEPTOS.Item("DIASR").Cap1 + _CONCEPTOS.Item("DIASS").Cap1
                ' Because each source was capped on its own, the sum can exceed 6: DIASO at 6 plus
                ' DIASP at 6 gives 12.
                _CONCEPTOS.Item("DAUS").Total = _CONCEPTOS.Item("DIASF").Total + _CONCEPTOS.Item("DIASO").Total + _CONCEPTOS.Item("DIASP").Total + _CONCEPTOS.Item("DIASR").Total + _CONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'PE' from the table returned by the worker object's GetAusentismos
    ''' rather than a global table, and stores the count only in DPE's Total. The window is always
    ''' the period's ordinary start and end dates, with no cut-off switch, no last-movement
    ''' adjustment and no PagoVigencia check.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim _PERIODO As CLS_PERIODO = mPERIODO

        Dim cantidad As Integer = 0

        Dim _dtAusent As DataTable
        Dim strFiltro As String
        Dim _DAUSENTIAMIENTO As DataRow()

        Try
            If _CONCEPTOS.Item("DPE").Capturado Then
                _CONCEPTOS.Item("DPE").Total = _CONCEPTOS.Item("DPE").Cap1
            Else
                _dtAusent = _TRABAJADOR.GetAusentismos
                ' When the worker object returns no table, cantidad stays 0 and Total is still set
                ' to 0.
                If Not _dtAusent Is Nothing Then
                    ' Dates here are #MM/dd/yyyy# literals of the DataTable expression syntax,
                    ' unlike the quoted dd/MM/yyyy text used by the other counters. Both bounds
                    ' are inclusive, and the filter has no worker key condition, relying on the
                    ' table returned by the worker object.
                    strFiltro = "(fecha_ausentismo>=#" & Format(_PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                              "(fecha_ausentismo<=#" & Format(_PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                              "(tipo_ausentismo IN ('PE'))"
                    _DAUSENTIAMIENTO = _dtAusent.Select(strFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                End If

                ' Cap1 is not written, so only Total reflects the computed count.
                _CONCEPTOS.Item("DPE").Total = cantidad

            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'C' in the global absence table over the absence window and stores the
    ''' count in DIASC's Total only; no cap is applied and Cap1 keeps its previous value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DIASC").Capturado Then
                _CONCEPTOS.Item("DIASC").Total = _CONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Checa si se toma el corte de nomina o no
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If

                    '-- Checa la fecha de ultimo movimiento del trabajador
                    '-- en base a ella determina la fecha inicial de calculo de IMSS
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If

                    cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                                 & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='C')"

                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtAUSENTISMOSc.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length
                    _CONCEPTOS.Item("DIASC").Total = cantidad
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'D' in the same absence table and window, writing only DDESC's Total
    ''' with no cap. When the concept is not captured and PagoVigencia is not 'NO', nothing is
    ''' written.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String
            Dim wINICIO As DateTime
            Dim wFIN As DateTime
            Dim cantidad As Integer = 0
            Dim _DAUSENTIAMIENTO As System.Data.DataRow()
            If _CONCEPTOS.Item("DDESC").Capturado Then
                _CONCEPTOS.Item("DDESC").Total = _CONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Checa si se toma el corte de nomina o no
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wINICIO = _PERIODO.FechaCorteInicial
                        wFIN = _PERIODO.FechaCorteFinal
                    Else
                        wINICIO = _PERIODO.FechaInicial
                        wFIN = _PERIODO.FechaFinal
                    End If

                    '-- Checa la fecha de ultimo movimiento del trabajador
                    '-- en base a ella determina la fecha inicial de calculo de IMSS
                    If _TRABAJADOR.FechaUltimoMov >= wINICIO And _TRABAJADOR.FechaUltimoMov <= wFIN Then
                        wINICIO = _TRABAJADOR.FechaUltimoMov
                    End If

                    cFiltro = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and " _
                               & "(fha194>='" & Format(wINICIO, "dd/MM/yyyy") & "'" _
                               & " and fha194<='" & Format(wFIN, "dd/MM/yyyy") & "') and (tipo ='D')"

                    _DAUSENTIAMIENTO = MOD_TABLAS.gdtAUSENTISMOSc.Select(cFiltro)
                    cantidad = _DAUSENTIAMIENTO.Length

                    ' Cap1 is left as it was, so DDESC's Cap1 and Total can differ after this
                    ' runs.
                    _CONCEPTOS.Item("DDESC").Total = cantidad

                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
#End Region

End Class
