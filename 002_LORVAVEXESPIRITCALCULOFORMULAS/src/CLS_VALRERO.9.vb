' Payroll formula routines on CLS_VALRERO. Each takes a worker, a period and the concept
' collection, and writes its result into the Cap1 and Total fields of one concept selected by its
' code. Simple deductions copy or fetch an amount. AJUS and REDO reshape the net total already in
' TOTA or CHEQ and push the difference into DEDU, so they need those totals filled first. The
' day-count routines count matching rows in the global tables gdtFALTAS, gdtAUSENTISMOSc and
' gdtINCAPACIDADES, using settings in gPARAMS02. Every routine catches its own exceptions, shows
' them in a message box and returns normally.
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept "69" takes the amount captured in Cap1 as its total, with no calculation. If
    ''' anything throws, such as a lookup of a missing code, the message box is the only sign: Total
    ''' stays as it was and the caller carries on.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS

        Try
            mMODELO = mCONCEPTOS
            mMODELO.Item("69").Total = mMODELO.Item("69").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as d_69_NotasConsumo_ for concept "73": the captured Cap1 becomes Total, and
    ''' errors are only displayed.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS

        Try
            mMODELO = mCONCEPTOS
            mMODELO.Item("73").Total = mMODELO.Item("73").Cap1

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of concept "85" into its Total; worker and period are not
    ''' consulted.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS

        Try
            mMODELO = mCONCEPTOS
            mMODELO.Item("85").Total = mMODELO.Item("85").Cap1

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of concept "86" into its Total; a failure leaves Total untouched
    ''' and is reported in a message box.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS

        Try
            mMODELO = mCONCEPTOS
            mMODELO.Item("86").Total = mMODELO.Item("86").Cap1

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other deductions, concept "99" is not taken from capture: its amount is fetched
    ''' for this worker and period and written to both Cap1 and Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS

        Try
            mMODELO = mCONCEPTOS

            ' Overwrites Cap1, so any value captured by hand for "99" is replaced by the fetched
            ' amount. The worker key is trimmed before the lookup.
            mMODELO.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
            mMODELO.Item("99").Total = mMODELO.Item("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rounds the net pay down to a whole unit after adding the worker's AJUSTE_anterior, and books
    ''' the removed fraction as concept AJUS. Cash-paid workers use TOTA and all others use CHEQ, so
    ''' that total must already be computed. AJUS is also added to DEDU so the deductions stay
    ''' consistent with the reduced net.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vAJUSTE As Integer

        Try
            mMODELO = mCONCEPTOS

            ' Case- and space-insensitive test, so " efectivo " also selects the TOTA branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate cuts toward zero. For example, TOTA 1234.75 plus
                ' AJUSTE_anterior 0.10 is 1234.85, which gives 1234. A negative sum of -3.4 gives
                ' -3. A sum outside the Int32 range makes Convert.ToInt32 throw before any field
                ' is written.
                vAJUSTE = Convert.ToInt32(Decimal.Truncate(mMODELO.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                ' The fraction dropped by the truncation: 1234.85 - 1234 = 0.85 in the example. It
                ' is computed before TOTA is overwritten on the next line, which it depends on.
                mMODELO.Item("AJUS").Total = mMODELO.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - vAJUSTE
                mMODELO.Item("TOTA").Total = vAJUSTE
                ' DEDU grows by the same 0.85, so the amount taken from TOTA reappears as a
                ' deduction.
                mMODELO.Item("DEDU").Total += mMODELO.Item("AJUS").Total
            Else
                ' Non-cash branch: identical arithmetic on CHEQ instead of TOTA. For example, CHEQ
                ' 980.30 plus 0.25 gives 980, so AJUS is 0.55 and DEDU grows by 0.55.
                vAJUSTE = Convert.ToInt32(Decimal.Truncate(mMODELO.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                mMODELO.Item("AJUS").Total = mMODELO.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - vAJUSTE
                mMODELO.Item("CHEQ").Total = vAJUSTE
                mMODELO.Item("DEDU").Total += mMODELO.Item("AJUS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds a cash worker's TOTA to the nearest whole unit and records the signed difference as
    ''' concept REDO, which is added to DEDU. Other payment types are left untouched, and REDO is
    ''' not written for them.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vTotal As Double
        Dim vREDONDEO As Double

        Try
            mMODELO = mCONCEPTOS

            ' Same case- and space-insensitive "EFECTIVO" test as in d_AJUS_AJUSTES_.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode uses banker's rounding: 1234.56 gives 1235, 1234.5 gives
                ' 1234, and 1235.5 gives 1236.
                vREDONDEO = Math.Round(mMODELO.Item("TOTA").Total, 0)
                ' Original minus rounded value, so REDO is negative when rounding went up: 1234.56
                ' - 1235 = -0.44. Rounding to two decimals removes floating-point residue from the
                ' subtraction.
                vTotal = mMODELO.Item("TOTA").Total - vREDONDEO
                vTotal = Math.Round(vTotal, 2)
                mMODELO.Item("REDO").Total = vTotal

                mMODELO.Item("TOTA").Total = vREDONDEO
                ' Adding a negative REDO lowers DEDU. In the example DEDU falls by 0.44 while TOTA
                ' rises by 0.44.
                mMODELO.Item("DEDU").Total += mMODELO.Item("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences (tipo 'F') for the worker within the period window. A value
    ''' captured by hand takes precedence over the count. Nothing is written when
    ''' gPARAMS02.PagoVigencia is not "NO", so Cap1 and Total keep their previous contents.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            ' Captured values win: Total mirrors Cap1 and the table is not queried at all.
            If mMODELO.Item("DIASF").Capturado Then
                mMODELO.Item("DIASF").Total = mMODELO.Item("DIASF").Cap1
                Exit Function
            End If

            ' The exact string "NO" is required here. Any other value, including lowercase, skips
            ' the calculation.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" counts over the period's cut-off dates; any other value
                ' uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                ' If the worker's last movement falls inside the window, counting starts from that
                ' date instead, so absences before it are excluded. A movement outside the window
                ' changes nothing.
                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Row filter on gdtFALTAS: worker key, fha194 between the two bounds (inclusive,
                ' dates written as dd/MM/yyyy) and type 'F'.
                vSelect = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                vQuery = gdtFALTAS.Select(vSelect)
                ' The result is the number of matching rows, zero when none match.
                vCantidad = vQuery.Length

                ' For periods whose category starts with "S", the count is capped at 6; for
                ' example, 8 matching rows give 6. Other categories are uncapped.
                If Mid(vPeriodo.Categoria, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If
                mMODELO.Item("DIASF").Cap1 = vCantidad
                mMODELO.Item("DIASF").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave rows (tipo 'PP') in gdtAUSENTISMOSc. Unlike its siblings, this method
    ''' runs whatever PagoVigencia is and applies no cap for "S" categories.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            ' As elsewhere, a captured DPXP skips the count and just copies Cap1 to Total.
            If mMODELO.Item("DPXP").Capturado Then
                mMODELO.Item("DPXP").Total = mMODELO.Item("DPXP").Cap1
                Exit Function
            End If

            ' Window selection and the clip to FechaUltimoMov follow
            ' c_DIASF_DiasFaltaInjustificada, driven by TipoCorteAusentismo.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                vFechaInicial = vPeriodo.FechaCorteInicial
                vFechaFinal = vPeriodo.FechaCorteFinal
            Else
                vFechaInicial = vPeriodo.FechaInicial
                vFechaFinal = vPeriodo.FechaFinal
            End If

            If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                vFechaInicial = mTRAB.FechaUltimoMov
            End If

            ' Same filter columns as the gdtFALTAS queries, but with type 'PP' and against the
            ' absences table.
            vSelect = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
            vQuery = gdtAUSENTISMOSc.Select(vSelect)
            vCantidad = vQuery.Length

            mMODELO.Item("DPXP").Cap1 = vCantidad
            mMODELO.Item("DPXP").Total = vCantidad

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Justified absences: identical flow to c_DIASF_DiasFaltaInjustificada, counting gdtFALTAS
    ''' rows of type 'J' into DIASJ, with the same 6-day cap for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            If mMODELO.Item("DIASJ").Capturado Then
                mMODELO.Item("DIASJ").Total = mMODELO.Item("DIASJ").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Only the type letter differs from the unjustified-absence filter, so both
                ' methods share window and clipping rules.
                vSelect = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='J')"
                vQuery = gdtFALTAS.Select(vSelect)
                vCantidad = vQuery.Length

                If Mid(vPeriodo.Categoria, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If

                mMODELO.Item("DIASJ").Cap1 = vCantidad
                mMODELO.Item("DIASJ").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness disability rows into DINCAP from gdtINCAPACIDADES. The window comes
    ''' from TipoCorteIncapacidades rather than the absence setting, and the filter is on tipo 'I'
    ''' with clasificacion 'E'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vDIAS As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0
            vDIAS = 0

            If mMODELO.Item("DINCAP").Capturado Then
                mMODELO.Item("DINCAP").Total = mMODELO.Item("DINCAP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' "A" selects the period cut-off dates, as in the absence routines but keyed on
                ' the disability setting.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' This table uses CLAVE_TRABAJADOR and FECHA as column names; the date bounds are
                ' inclusive, as in the other filters.
                vSelect = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                vQuery = gdtINCAPACIDADES.Select(vSelect)
                vCantidad = vQuery.Length

                ' Categoria is trimmed before its first character is tested, so a leading space
                ' does not hide an "S" here as it would in the sibling methods.
                If Mid(vPeriodo.Categoria.Trim, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If

                mMODELO.Item("DINCAP").Cap1 = vCantidad
                mMODELO.Item("DINCAP").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity disability: same flow as c_DINCAP_DiasIncapacidadEG, but filtering clasificacion
    ''' 'M' and writing DIASM, with the untrimmed category test.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            If mMODELO.Item("DIASM").Capturado Then
                mMODELO.Item("DIASM").Total = mMODELO.Item("DIASM").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Matches tipo 'I' rows classified 'M' within the clipped window.
                vSelect = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                vQuery = gdtINCAPACIDADES.Select(vSelect)
                vCantidad = vQuery.Length

                If Mid(vPeriodo.Categoria, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If

                mMODELO.Item("DIASM").Cap1 = vCantidad
                mMODELO.Item("DIASM").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk disability: same flow as the other disability counts, selecting clasificacion 'T'
    ''' into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            If mMODELO.Item("DIAST").Capturado Then
                mMODELO.Item("DIAST").Total = mMODELO.Item("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Only the classification letter 'T' distinguishes this filter from the maternity
                ' and general-illness ones.
                vSelect = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                vQuery = gdtINCAPACIDADES.Select(vSelect)
                vCantidad = vQuery.Length

                If Mid(vPeriodo.Categoria, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If

                mMODELO.Item("DIAST").Cap1 = vCantidad
                mMODELO.Item("DIAST").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'O' into DIASO. It uses the absence cut-off setting and
    ''' applies the 6-day cap for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            If mMODELO.Item("DIASO").Capturado Then
                mMODELO.Item("DIASO").Total = mMODELO.Item("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Same worker and date bounds as the other gdtFALTAS queries, with type 'O'.
                vSelect = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                vQuery = gdtFALTAS.Select(vSelect)
                vCantidad = vQuery.Length

                If Mid(vPeriodo.Categoria, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If

                mMODELO.Item("DIASO").Cap1 = vCantidad
                mMODELO.Item("DIASO").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-leave days: counts gdtFALTAS rows of type 'P' into DIASP, following the flow of
    ''' c_DIASF_DiasFaltaInjustificada.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMODELO As CLS_COLLECTION_CONCEPTOS
        Dim vFechaInicial As DateTime
        Dim vFechaFinal As DateTime
        Dim vCantidad As Integer
        Dim vPeriodo As CLS_PERIODO
        Dim vQuery() As DataRow
        Dim vSelect As String
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            mMODELO = mCONCEPTOS
            vPeriodo = mPERIODO

            vCantidad = 0

            If mMODELO.Item("DIASP").Capturado Then
                mMODELO.Item("DIASP").Total = mMODELO.Item("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicial = vPeriodo.FechaCorteInicial
                    vFechaFinal = vPeriodo.FechaCorteFinal
                Else
                    vFechaInicial = vPeriodo.FechaInicial
                    vFechaFinal = vPeriodo.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= vFechaInicial And mTRAB.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Type 'P' here is distinct from 'PP', which is counted from gdtAUSENTISMOSc by
                ' c_DPXP_DiasPermisoPaternidad.
                vSelect = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                vQuery = gdtFALTAS.Select(vSelect)
                vCantidad = vQuery.Length

                If Mid(vPeriodo.Categoria, 1, 1) = "S" And vCantidad > 6 Then
                    vCantidad = 6
                End If

                ' Cap1 receives the computed count too, so later readers of Cap1 see the same
                ' number as Total.
                mMODELO.Item("DIASP").Cap1 = vCantidad
                mMODELO.Item("DIASP").Total = vCantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

End Class
