' Computes payroll concept values for one worker and period by writing Cap1 and Total into entries
' of a concept collection looked up by code. Three functions settle money amounts: one fetches an
' overdraft figure, and two split the net payable into a whole part and a remainder that is moved
' into DEDU. The net payable is TOTA for cash payment and CHEQ otherwise, so those totals must
' already be computed. The rest count days of absence, paternity leave and disability by selecting
' the worker's rows from global DataTables inside a date window chosen by global parameters,
' unless the concept was captured by hand. None returns a value, and any exception is shown in a
' message box and swallowed, leaving whatever was already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Imports System.Math
Imports Espirit.Calculo.Tablas
Imports Procnasa
Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO
#Region " VARIABLES "
    
    ''' <summary>
    ''' Stores the overdraft amount for the worker and period in concept 99R, keeping Cap1 and Total
    ''' equal. Because the inner With is on the period, .SecuenciaActual and .Clave come from
    ''' mPERIODO. The worker key is referenced by name and trimmed before the lookup.
    ''' </summary>
    Function d_99_R_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            mCONCEPTOS_flujo = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    mCONCEPTOS_flujo.Item("99R").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                    mCONCEPTOS_flujo.Item("99R").Total = mCONCEPTOS_flujo.Item("99R").Cap1
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed and the function then ends normally, so the caller
            ' carries on with 99R unchanged if the lookup itself failed.
            MessageBox.Show("d_99_R_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Makes the net payable a whole number after carrying in the worker's AJUSTE_anterior; the
    ''' base is TOTA for cash payment and CHEQ for any other TipoPago. The base plus the previous
    ''' adjustment is truncated toward zero and the fraction is stored in AJUS. The base becomes the
    ''' whole part and AJUS is added to DEDU, so base plus DEDU grows by exactly AJUSTE_anterior.
    ''' Example: TOTA 1234.56 and AJUSTE_anterior 0.30 give 1234.86, so TOTA becomes 1234, AJUS 0.86
    ''' and DEDU rises by 0.86.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim redondeo As Integer
        Try

            mCONCEPTOS_flujo = mCONCEPTOS

            ' Compares the trimmed, upper-cased text, so "efectivo " also selects the cash branch;
            ' every other value, including an empty string, falls to the CHEQ branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate cuts toward zero, so a negative sum such as -10.40 gives -10
                ' and AJUS -0.40. A sum outside the Int32 range makes ToInt32 throw before
                ' anything is written.
                redondeo = System.Convert.ToInt32(Decimal.Truncate(mCONCEPTOS_flujo.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                mCONCEPTOS_flujo.Item("AJUS").Total = mCONCEPTOS_flujo.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - redondeo
                mCONCEPTOS_flujo.Item("TOTA").Total = redondeo
                mCONCEPTOS_flujo.Item("DEDU").Total += mCONCEPTOS_flujo.Item("AJUS").Total
            Else
                ' Same steps as the cash branch, applied to CHEQ; TOTA is left untouched here.
                redondeo = System.Convert.ToInt32(Decimal.Truncate(mCONCEPTOS_flujo.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                mCONCEPTOS_flujo.Item("AJUS").Total = mCONCEPTOS_flujo.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - redondeo
                mCONCEPTOS_flujo.Item("CHEQ").Total = redondeo
                mCONCEPTOS_flujo.Item("DEDU").Total += mCONCEPTOS_flujo.Item("AJUS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Rounds the cash net payable TOTA to the nearest whole unit and moves the difference into
    ''' REDO and DEDU, keeping TOTA plus DEDU unchanged up to two decimals. Workers not paid in cash
    ''' are left as they are. Unlike d_AJUS_AJUSTES_, it rounds to nearest instead of truncating and
    ''' does not add AJUSTE_anterior.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'REDONDEO
        'No se toman en centavos
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim aux, redondeo As Double

        Try
            mCONCEPTOS_flujo = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with zero digits uses round-half-to-even, so 1234.50 becomes 1234
                ' (REDO 0.50) and 1235.50 becomes 1236 (REDO -0.50). A value of 1234.56 becomes
                ' 1235 with REDO -0.44.
                redondeo = Math.Round(mCONCEPTOS_flujo.Item("TOTA").Total, 0)
                aux = mCONCEPTOS_flujo.Item("TOTA").Total - redondeo
                ' The subtraction is done in Double, so the remainder is rounded to two decimals
                ' to drop binary fractions before it is stored and added to DEDU.
                aux = Math.Round(aux, 2)
                mCONCEPTOS_flujo.Item("REDO").Total = aux
                mCONCEPTOS_flujo.Item("TOTA").Total = redondeo
                mCONCEPTOS_flujo.Item("DEDU").Total += mCONCEPTOS_flujo.Item("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Counts unjustified absence days for concept DIASF from gdtFALTAS rows with tipo 'F' for the
    ''' worker. The search window is the period or cut-off window, trimmed to the worker's last
    ''' movement date. A hand-captured value takes priority, and nothing is computed unless
    ''' gPARAMS02.PagoVigencia is "NO".
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS FALTA INJUSTIFICADA
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drFALTASc() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                ' For a captured concept, the typed Cap1 becomes Total and no table is read.
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    ' Parameter value "A" uses the cut-off dates of the period; any other value
                    ' uses the period's own start and end.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then 'Saca los dias entre el corte.
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If ((mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF)) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    ' The key is trimmed, dates are written as dd/MM/yyyy inside the filter text,
                    ' and both date bounds are inclusive. A single quote in the key would make the
                    ' expression invalid, so Select throws and the Catch shows the error with
                    ' DIASF unwritten.
                    strFiltro = "(cve146='" + mTRABAJADOR_flujo.Clave.Trim + "') and (fha194>='" + Format(FechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='F')"
                    drFALTASc = gdtFALTAS.Select(strFiltro)
                    ' Each matching row counts as one day, so two rows on the same date count as
                    ' two.
                    cont = drFALTASc.Length
                    ' For ClaveTipoNomina "1" the count is capped at 6, so 8 rows give 6; other
                    ' payroll types keep the full count.
                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont > 6 Then
                        cont = 6
                    End If
                    ' Cap1 is overwritten with the computed count as well, so anything reading
                    ' Cap1 later sees the same number as Total.
                    .Item("DIASF").Cap1 = cont
                    .Item("DIASF").Total = cont
                End If
            End With
        Catch ex As Exception
            ' As in the other functions, the error is only shown and the function returns
            ' normally.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Computes the same unjustified absence count as c_DIASF_DiasFaltaInjustificada, from the same
    ''' table and window and with the same cap, but reads and writes concept DIASFR. With the same
    ''' globals, the two differ only when one of them was captured by hand.
    ''' </summary>
    Overridable Function c_DIASF_R_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS FALTA INJUSTIFICADA
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drFALTASc() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DIASFR").Capturado = True Then
                    .Item("DIASFR").Total = .Item("DIASFR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then 'Saca los dias entre el corte.
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If ((mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF)) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    strFiltro = "(cve146='" + mTRABAJADOR_flujo.Clave.Trim + "') and (fha194>='" + Format(FechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='F')"
                    drFALTASc = gdtFALTAS.Select(strFiltro)
                    cont = drFALTASc.Length
                    ' Same cap as DIASF: at most 6 days for ClaveTipoNomina "1".
                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont > 6 Then
                        cont = 6
                    End If
                    .Item("DIASFR").Cap1 = cont
                    .Item("DIASFR").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_R_DiasFaltaInjustificada_ : " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Counts paternity leave days for DPXP from gdtAUSENTISMOSc rows with tipo 'PP', using the
    ''' same window rules as the absence counts. Unlike those, it has no PagoVigencia gate and no
    ''' cap, so an uncaptured DPXP is recomputed whatever PagoVigencia holds and may exceed 6.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS AUSENTISMO DIAS PERMISO PATERNIDAD
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' The window follows TipoCorteAusentismo, the same parameter as the absence
                    ' counts, not the disability one.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    ' Same filter shape as the absence count, but against the absence table with
                    ' tipo 'PP'; each matching row is one day.
                    strFiltro = "(cve146='" + mTRABAJADOR_flujo.Clave.Trim + "') and (fha194>='" + Format(FechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='PP')"
                    drINCAPs = gdtAUSENTISMOSc.Select(strFiltro)
                    cont = drINCAPs.Length
                    .Item("DPXP").Cap1 = cont
                    .Item("DPXP").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Same count as c_DPXP_DiasPermisoPaternidad, kept in concept DPXPR; it is likewise ungated
    ''' and uncapped.
    ''' </summary>
    Overridable Function c_DPXP_R_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS AUSENTISMO DIAS PERMISO PATERNIDAD
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DPXPR").Capturado = True Then
                    .Item("DPXPR").Total = .Item("DPXPR").Cap1
                Else
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    strFiltro = "(cve146='" + mTRABAJADOR_flujo.Clave.Trim + "') and (fha194>='" + Format(FechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='PP')"
                    drINCAPs = gdtAUSENTISMOSc.Select(strFiltro)
                    cont = drINCAPs.Length
                    .Item("DPXPR").Cap1 = cont
                    .Item("DPXPR").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_R_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Counts general illness disability days for DINCAP from gdtINCAPACIDADES rows with tipo 'I'
    ''' and clasificacion 'E'. The structure matches the absence count, including the PagoVigencia
    ''' gate and the cap of 6 for ClaveTipoNomina "1". This table, however, is filtered on the
    ''' columns CLAVE_TRABAJADOR and FECHA.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS INCAPACIDAD ENFERMEDAD GENERAL
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPEs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    ' Disability counts pick their window from TipoCorteIncapacidades, so they can
                    ' use cut-off dates while absence counts use period dates, or the reverse.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    strFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR_flujo.Clave.Trim + "') and (FECHA>='" + Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'E')"
                    drINCAPEs = gdtINCAPACIDADES.Select(strFiltro)
                    cont = drINCAPEs.Length
                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont > 6 Then
                        cont = 6
                    End If
                    .Item("DINCAP").Cap1 = cont
                    .Item("DINCAP").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Same general illness count as c_DINCAP_DiasIncapacidadEG, kept in DINCAPR, except for the
    ''' adjustment applied to ClaveTipoNomina "1".
    ''' </summary>
    Overridable Function c_DINCAP_R_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS INCAPACIDAD ENFERMEDAD GENERAL
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPEs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DINCAPR").Capturado = True Then
                    .Item("DINCAPR").Total = .Item("DINCAPR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    strFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR_flujo.Clave.Trim + "') and (FECHA>='" + Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'E')"
                    drINCAPEs = gdtINCAPACIDADES.Select(strFiltro)
                    cont = drINCAPEs.Length
                    ' For payroll type "1", any count of 6 or more becomes 7: 6 rows give 7 and 9
                    ' rows give 7, while 5 rows stay 5. A count of 6 is therefore never stored for
                    ' that type.
                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont >= 6 Then
                        cont = 7
                    End If
                    .Item("DINCAPR").Cap1 = cont
                    .Item("DINCAPR").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_R_DiasIncapacidadEG : " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Counts maternity disability days for DIASM from gdtINCAPACIDADES rows with tipo 'I' and
    ''' clasificacion 'M', with the same gate, disability window and cap of 6 as DINCAP.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS INCAPACIDAD MATERNIDAD
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPMs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DIASM").Capturado = True Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    strFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR_flujo.Clave.Trim + "') and (FECHA>='" + Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo = 'I') and (clasificacion ='M')"
                    drINCAPMs = gdtINCAPACIDADES.Select(strFiltro)
                    cont = drINCAPMs.Length

                    ' A maternity count above 6 for ClaveTipoNomina "1" is stored as 6.
                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont > 6 Then
                        cont = 6
                    End If

                    .Item("DIASM").Cap1 = cont
                    .Item("DIASM").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Same maternity count as c_DIASM_DiasIncapacidadMaternidad, kept in DIASMR, with the ordinary
    ''' cap of 6 rather than the 7 used by DINCAPR.
    ''' </summary>
    Overridable Function c_DIASM_R_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS INCAPACIDAD MATERNIDAD
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPMs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DIASMR").Capturado = True Then
                    .Item("DIASMR").Total = .Item("DIASMR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    strFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR_flujo.Clave.Trim + "') and (FECHA>='" + Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion ='M')"
                    drINCAPMs = gdtINCAPACIDADES.Select(strFiltro)
                    cont = drINCAPMs.Length

                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont > 6 Then
                        cont = 6
                    End If

                    .Item("DIASMR").Cap1 = cont
                    .Item("DIASMR").Total = cont
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_R_DiasIncapacidadMaternidad : " + ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Counts risk disability days for DIAST from gdtINCAPACIDADES rows with tipo 'I' and
    ''' clasificacion 'T', with the same gate, disability window and cap of 6 as the other
    ''' disability counts.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS INCAPACIDAD RiesgO
        Dim mCONCEPTOS_flujo As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim FechaI, FechaF As Date
        Dim cont As Integer
        Dim mPERIODO_flujo As CLS_PERIODO
        Dim drINCAPRs() As DataRow
        Dim strFiltro As String
        Dim mTRABAJADOR_flujo As CLS_TRABAJADORc
        Try
            mTRABAJADOR_flujo = mTRABAJADOR
            mCONCEPTOS_flujo = mCONCEPTOS
            mPERIODO_flujo = mPERIODO
            cont = 0

            With mCONCEPTOS_flujo
                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaI = mPERIODO_flujo.FechaCorteInicial
                        FechaF = mPERIODO_flujo.FechaCorteFinal
                    Else
                        FechaI = mPERIODO_flujo.FechaInicial
                        FechaF = mPERIODO_flujo.FechaFinal
                    End If
                    'Si la fecha de alta esta entre las fechas del período
                    If (mTRABAJADOR_flujo.FechaUltimoMov >= FechaI) And (mTRABAJADOR_flujo.FechaUltimoMov <= FechaF) Then
                        FechaI = mTRABAJADOR_flujo.FechaUltimoMov
                    End If
                    ' Among DINCAP, DIASM and DIAST, a row with clasificacion 'E', 'M' or 'T'
                    ' feeds only the matching concept. Rows with any other clasificacion are
                    ' counted by none of them.
                    strFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR_flujo.Clave.Trim + "') and (FECHA>='" + Format(FechaI, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion ='T')"
                    drINCAPRs = gdtINCAPACIDADES.Select(strFiltro)
                    cont = drINCAPRs.Length
                    If mTRABAJADOR_flujo.ClaveTipoNomina.Trim() = "1" And cont > 6 Then
                        cont = 6
                    End If
                    .Item("DIAST").Cap1 = cont
                    .Item("DIAST").Total = cont
                End If
            End With
        Catch ex As Exception
            ' The error is shown and swallowed like the others, and DIAST keeps its previous
            ' values if the failure came before the writes.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
    
#End Region

#Region " METODOS "
    
#End Region

End Class
