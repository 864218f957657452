' Payroll day-count formulas for one worker and one period. Most of them count the rows of a
' shared absence DataTable that fall in a date window and store that count in a concept's Cap1 and
' Total. When the concept was captured by hand, Cap1 is copied into Total instead. The window is
' either the period's cut-off dates or its own dates, chosen by a gPARAMS02 setting, and its start
' moves to the worker's last movement date when that date falls inside it. c_DNOM_DiasDeNomina
' reads the totals these formulas leave in the concept collection, so they must run before it, and
' c_49_PREVISION_SOCIAL_ reads DNOM in turn. No method sets a return value, so each returns
' Nothing, and each shows any exception in a message box instead of raising it.
Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts incapacity rows of type 'I' and classification 'T' from gdtINCAPACIDADES for the
    ''' worker. The result lives in the DIAST concept, not in the return value.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            ' A hand-captured value wins: Cap1 becomes Total and no table lookup is done.
            If oConceptos("DIAST").Capturado Then
                oConceptos("DIAST").Total = oConceptos("DIAST").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", nothing is written, so DIAST
                ' keeps whatever Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    ' Setting "A" uses the period's cut-off range; any other value uses the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    ' Both ends are inclusive. Example: with a window of 01/03 to 15/03 and a last
                    ' movement on 10/03, the count covers 10/03 to 15/03. With a last movement on
                    ' 20/02 or 20/03, the window stays unchanged.
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If
                    ' The filter is a DataTable.Select expression built by string concatenation,
                    ' with both date bounds inclusive. The worker key is trimmed first, so
                    ' trailing spaces in Clave do not block a match.
                    Dim sFiltro = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(dFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    Dim incapacidad() As DataRow = gdtINCAPACIDADES.Select(sFiltro)
                    ' The value is the number of matching rows, not a sum of any column in them.
                    iimporte = incapacidad.Length
                    ' For a period category starting with "S", the count is capped at 6. Example:
                    ' 8 matching rows give 6.
                    If Mid(oPeriodo.Categoria, 1, 1) = "S" And iimporte > 6 Then iimporte = 6
                    ' The cap of 15 applies only when three things hold: the category starts with
                    ' "Q", the worker's factor is "C", and PagoConfianza is true. Example: 20 rows
                    ' give 15 in that case and stay 20 otherwise.
                    If Mid(oPeriodo.Categoria, 1, 1) = "Q" And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And iimporte > 15 Then iimporte = 15
                    ' Cap1 is written as well as Total, so later code that sums Cap1 values, such
                    ' as DAUS, sees the computed count.
                    oConceptos("DIAST").Cap1 = iimporte
                    oConceptos("DIAST").Total = iimporte

                End If
            End If

        Catch ex As Exception
            ' The run is not stopped; DIAST keeps whatever had been written before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same window logic as DIAST but counts gdtFALTAS rows of type 'O', with the cut-off
    ''' choice taken from TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DIASO").Capturado Then
                oConceptos("DIASO").Total = oConceptos("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' The gdtFALTAS filter uses the columns cve146 for the worker key and fha194
                    ' for the date. The inclusive date bounds match the incapacity lookup.
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Dim incapacidad() As DataRow = gdtFALTAS.Select(sFiltro)
                    iimporte = incapacidad.Length
                    ' Here the cap of 6 depends on the worker's payroll type key being "1" after
                    ' trimming, not on the period category. Example: 9 rows give 6 for that type
                    ' and stay 9 for any other.
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And iimporte > 6 Then iimporte = 6
                    oConceptos("DIASO").Cap1 = iimporte
                    oConceptos("DIASO").Total = iimporte

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as DIASO, counting gdtFALTAS rows of type 'P' into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DIASP").Capturado Then
                oConceptos("DIASP").Total = oConceptos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' Only the tipo letter differs from the DIASO filter; the window and the cap
                    ' of 6 follow the same rules.
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Dim incapacidad() As DataRow = gdtFALTAS.Select(sFiltro)
                    iimporte = incapacidad.Length
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And iimporte > 6 Then iimporte = 6
                    oConceptos("DIASP").Cap1 = iimporte
                    oConceptos("DIASP").Total = iimporte

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as DIASO, counting gdtFALTAS rows of type 'R' into DIASR. Cap1 and Total are
    ''' both set.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DIASR").Capturado Then
                oConceptos("DIASR").Total = oConceptos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' Counts rows of type 'R' in the same inclusive window, capped at 6 for
                    ' payroll type "1".
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Dim incapacidad() As DataRow = gdtFALTAS.Select(sFiltro)
                    iimporte = incapacidad.Length
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And iimporte > 6 Then iimporte = 6
                    oConceptos("DIASR").Cap1 = iimporte
                    oConceptos("DIASR").Total = iimporte

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as DIASO, counting gdtFALTAS rows of type 'S' into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DIASS").Capturado Then
                oConceptos("DIASS").Total = oConceptos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' Counts rows of type 'S'; the rest of the filter matches the other gdtFALTAS
                    ' lookups.
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Dim incapacidad() As DataRow = gdtFALTAS.Select(sFiltro)
                    iimporte = incapacidad.Length
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And iimporte > 6 Then iimporte = 6
                    oConceptos("DIASS").Cap1 = iimporte
                    oConceptos("DIASS").Total = iimporte

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the five gdtFALTAS-based day concepts into DAUS. There is no capture check, so DAUS is
    ''' overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            ' The dates computed below do not feed the sums. Only the concept values already in
            ' the collection matter, so DIASF, DIASO, DIASP, DIASR and DIASS must be set before
            ' this runs.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dFechaI As Date
                Dim dFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dFechaI = oPeriodo.FechaCorteInicial
                    dFechaF = oPeriodo.FechaCorteFinal
                Else
                    dFechaI = oPeriodo.FechaInicial
                    dFechaF = oPeriodo.FechaFinal
                End If
                If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                    dFechaI = oTrabajador.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately. A captured concept contributes its Cap1 to
                ' both sums, because its formula copied Cap1 into Total. Example: DIASF 2, DIASO 1
                ' and the rest 0 give 3 in both.
                oConceptos("DAUS").Cap1 = oConceptos("DIASF").Cap1 + oConceptos("DIASO").Cap1 + oConceptos("DIASP").Cap1 + oConceptos("DIASR").Cap1 + _
                                          oConceptos("DIASS").Cap1
                oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + _
                                           oConceptos("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'C' from gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS counts, it
    ''' applies no cap and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DIASC").Capturado Then
                oConceptos("DIASC").Total = oConceptos("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' The filter has the same cve146 and fha194 shape as the gdtFALTAS lookups,
                    ' applied to a different table.
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
                    Dim incapacidad() As DataRow = gdtAUSENTISMOSc.Select(sFiltro)
                    iimporte = incapacidad.Length
                    ' Cap1 is left untouched, so DIASC.Cap1 keeps its earlier value while Total
                    ' holds the computed count.
                    oConceptos("DIASC").Total = iimporte
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'D' from gdtAUSENTISMOSc into DDESC.Total, with no cap and no Cap1
    ''' update.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DDESC").Capturado Then
                oConceptos("DDESC").Total = oConceptos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' Only the tipo letter distinguishes this count from DIASC and DIASX on the
                    ' same table.
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dim incapacidad() As DataRow = gdtAUSENTISMOSc.Select(sFiltro)
                    iimporte = incapacidad.Length
                    oConceptos("DDESC").Total = iimporte
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'X' from gdtAUSENTISMOSc into DIASX.Total, with no cap and no Cap1
    ''' update.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0

            If oConceptos("DIASX").Capturado Then
                oConceptos("DIASX").Total = oConceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaI As Date
                    Dim dFechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = oPeriodo.FechaCorteInicial
                        dFechaF = oPeriodo.FechaCorteFinal
                    Else
                        dFechaI = oPeriodo.FechaInicial
                        dFechaF = oPeriodo.FechaFinal
                    End If
                    If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                        dFechaI = oTrabajador.FechaUltimoMov
                    End If

                    ' Both bounds are inclusive, so a row dated on the window's last day is
                    ' counted.
                    Dim sFiltro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Dim incapacidad() As DataRow = gdtAUSENTISMOSc.Select(sFiltro)
                    iimporte = incapacidad.Length
                    oConceptos("DIASX").Total = iimporte
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows with CLAVE_AUSENTISMO 'V' from gdtVACACIONES into DVAC.Total. Unlike
    ''' the other counts, it runs whatever the PagoVigencia setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim iimporte As Integer = 0
            ' A captured DVAC copies Cap1 into Total even when Cap1 is 0. c_DIAS_DiasVacaciones
            ' handles that case differently.
            If oConceptos("DVAC").Capturado Then
                oConceptos("DVAC").Total = oConceptos("DVAC").Cap1
            Else

                Dim dFechaI As Date
                Dim dFechaF As Date
                ' The window choice is governed by TipoCorteVacaciones, separate from the
                ' incapacity and absence settings.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dFechaI = oPeriodo.FechaCorteInicial
                    dFechaF = oPeriodo.FechaCorteFinal
                Else
                    dFechaI = oPeriodo.FechaInicial
                    dFechaF = oPeriodo.FechaFinal
                End If
                If oTrabajador.FechaUltimoMov >= dFechaI And oTrabajador.FechaUltimoMov <= dFechaF Then
                    dFechaI = oTrabajador.FechaUltimoMov
                End If

                ' This filter uses the column names CLAVE_TRABAJADOR and FECHA, like the
                ' incapacity table, rather than cve146 and fha194.
                Dim sFiltro = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(dFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dim incapacidad() As DataRow = gdtVACACIONES.Select(sFiltro)
                iimporte = incapacidad.Length
                oConceptos("DVAC").Total = iimporte
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the payable days, DNOM, from the worker's worked days minus the day concepts set by
    ''' the formulas above. DVAC, DIASC and the absence and incapacity concepts must therefore
    ''' already hold their totals.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim iDiasNoPagados As Double = 0
        Dim iDiasNoTrabajados As Double = 0
        Dim iDiasTrabajados As Double = 0
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            ' A captured DNOM also forces DVIG.Total to the same value, so both stay in step.
            If oConceptos("DNOM").Capturado Then
                oConceptos("DNOM").Total = oConceptos("DNOM").Cap1
                oConceptos("DVIG").Total = oConceptos("DNOM").Cap1
            Else
                ' When only DVIG is captured, DVIG's Total is used, not its Cap1. That Total must
                ' already have been filled by whatever handles DVIG.
                If oConceptos("DVIG").Capturado Then
                    oConceptos("DNOM").Total = oConceptos("DVIG").Total
                Else

                    ' In this branch the two local day counters are still zero, so the result
                    ' reduces to DiasTrabajados - DVAC + SEPD. Example: 15 - 3 + 0 = 12.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        oConceptos("DNOM").Total = oTrabajador.DiasTrabajados - oConceptos("DVAC").Total
                        iDiasTrabajados = oConceptos("DNOM").Total
                        oConceptos("DNOM").Total = iDiasTrabajados - (iDiasNoPagados + iDiasNoTrabajados) + oConceptos("SEPD").Total
                    Else
                        ' SEPD adds to the worked days, while vacation and paid-leave days (DVAC
                        ' and DIASC) are taken off before absences.
                        iDiasTrabajados = oTrabajador.DiasTrabajados + oConceptos("SEPD").Total
                        iDiasNoTrabajados = oConceptos("DVAC").Total + oConceptos("DIASC").Total
                        iDiasNoPagados = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASO").Total + _
                                oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
                        ' The first clamp keeps the intermediate value at 0 or more before
                        ' absences are subtracted.
                        oConceptos("DNOM").Total = iDiasTrabajados - iDiasNoTrabajados
                        If oConceptos("DNOM").Total < 0 Then oConceptos("DNOM").Total = 0

                        ' The Totals are copied back into Cap1, so the Cap1 and Total of every
                        ' absence and incapacity concept agree after this run.
                        oConceptos("DIASF").Cap1 = oConceptos("DIASF").Total
                        oConceptos("DINCAP").Cap1 = oConceptos("DINCAP").Total
                        oConceptos("DIASM").Cap1 = oConceptos("DIASM").Total
                        oConceptos("DIAST").Cap1 = oConceptos("DIAST").Total
                        oConceptos("DIASO").Cap1 = oConceptos("DIASO").Total
                        oConceptos("DIASP").Cap1 = oConceptos("DIASP").Total
                        oConceptos("DIASR").Cap1 = oConceptos("DIASR").Total
                        oConceptos("DIASS").Cap1 = oConceptos("DIASS").Total

                        ' DAUS is rebuilt here from eight concepts, including DINCAP and DIASM.
                        ' This replaces the five-concept sum that c_DAUS_DiasDeAusentismos may
                        ' have stored.
                        oConceptos("DAUS").Cap1 = oConceptos("DINCAP").Cap1 + oConceptos("DIASM").Cap1 + oConceptos("DIAST").Cap1 + oConceptos("DIASF").Cap1 + oConceptos("DIASO").Cap1 + oConceptos("DIASP").Cap1 + oConceptos("DIASR").Cap1 + oConceptos("DIASS").Cap1
                        oConceptos("DAUS").Total = oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
                        oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
                        ' Worked example: 15 worked days, SEPD 0, DVAC 3 and DIASC 1 give 11. With
                        ' DIASF 2 and DIAST 1, DAUS is 3 and DNOM becomes 8.
                        oConceptos("DNOM").Total = oConceptos("DNOM").Total - oConceptos("DAUS").Total
                    End If

                End If
            End If

            ' Every branch ends with DNOM clamped at zero, including the captured ones. Example:
            ' absences of 14 against 11 available days yield 0, not -3.
            If oConceptos("DNOM").Total < 0 Then oConceptos("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This adds the totals of the configured perception concepts into concept 49 and puts the
    ''' result, capped at the daily base amount times days, into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim subTotal As Double
        Dim Importe As Double
        Dim iDias As Integer
        Dim oConceptoX As CLS_CONCEPTO
        Dim sConcepto As String
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            ' DNOM and DPEND must already be final, so this formula runs after
            ' c_DNOM_DiasDeNomina. Their sum is converted to Integer on assignment.
            iDias = oConceptos("DNOM").Total + oConceptos("DPEND").Total
            ' The concept's AplicaUma flag selects the daily UMA or the minimum wage as the
            ' per-day amount.
            Importe = IIf(oConceptos("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            subTotal = Importe * iDias
            ' Decimal.Truncate drops the fraction of the limit. Example: 100.5 per day times 15
            ' days gives 1507.5, which becomes 1507.
            subTotal = Decimal.Truncate(subTotal)

            ' The loop walks the whole collection passed in, so any concept whose key is in the
            ' configured list adds to 49, in collection order.
            For Each oConceptoX In mCONCEPTOS
                sConcepto = oConceptoX.Clave.Trim & ","
                ' The key and the list, its spaces dropped, are wrapped in commas, so only a whole
                ' entry matches. A nonzero InStr position combined with the True of
                ' the type test gives a nonzero value, which counts as a match. Only perception
                ' concepts, type "P", are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & sConcepto) And oConceptoX.TipoConcepto.Trim = "P" Then
                    ' The addition uses +=, so 49's existing Total is the starting point. Running
                    ' this formula twice without resetting 49 would add the same totals again.
                    oConceptos("49").Total += oConceptoX.Total
                End If
            Next
            ' The exempt amount is the total of concept 49, up to the limit of daily base amount
            ' times days.
            oConceptos("EX49").Total = IIf(oConceptos("49").Total > subTotal, subTotal, oConceptos("49").Total)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the worker's stored vacation days. The annuals, balances and overtime
    ''' collections are accepted but not read here.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim iimporte As Integer = 0
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured DVAC with Cap1 of 0 is ignored, and the existing Total stays as it was.
            If oConceptos("DVAC").Capturado Then
                If oConceptos("DVAC").Cap1 <> 0 Then
                    oConceptos("DVAC").Total = oConceptos("DVAC").Cap1
                End If
            Else
                ' DiasVacaciones is converted to Integer. Zero or negative values leave DVAC.Total
                ' unchanged rather than clearing it.
                iimporte = oTrabajador.DiasVacaciones
                If iimporte > 0 Then
                    oConceptos("DVAC").Total = iimporte
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
