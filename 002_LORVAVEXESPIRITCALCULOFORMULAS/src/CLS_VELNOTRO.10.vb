' Computes payroll day counts and related totals for one worker in one period, and writes each
' result into keyed entries of the shared CLS_COLLECTION_CONCEPTOS passed in, such as DVAC, DVIG,
' SEPD, DNOM and PIMSP. Many methods first check the entry's Capturado flag and, when it is set,
' take the manually captured Cap1 instead of computing. The methods read each other's totals
' through that collection, so call order decides the results: SEPD is derived from DVIG and DVAC,
' DNOM adds SEPD, and in PagoVigencia "NO" mode c_SEPD_SeptimoDia rescales absence totals that
' c_DNOM_DiasDeNomina and c_PIMSP_PROVISION_IMSS_ also read. Global settings in gPARAMS02 and
' global DataTables supply the switches and source rows. Every method catches its own exceptions
' and shows them in a MessageBox, so a failure leaves any totals already written in place and the
' caller carries on.
Imports System.Windows.Forms

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's type X rows in gdtAUSENTISMOSc inside a date window and stores the count
    ''' as the DIASX total, one day per row. The count only runs when PagoVigencia is "NO"; with any
    ''' other value an uncaptured DIASX keeps whatever total it already had. The result is the write
    ''' to CONCEPTOS; nothing is returned.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mtotal_movimientos As Integer = 0

            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFecha_Inicio As Date
                    Dim mFecha_Final As Date

                    ' An "A" cut type counts over the period's cut dates instead of its calendar
                    ' dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFecha_Inicio = PERIODO.FechaCorteInicial
                        mFecha_Final = PERIODO.FechaCorteFinal
                    Else
                        mFecha_Inicio = PERIODO.FechaInicial
                        mFecha_Final = PERIODO.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts at
                    ' that date: a window of days 1 to 15 with a movement on day 10 counts only
                    ' days 10 to 15, while a movement outside the window leaves it whole.
                    If TRABAJADOR.FechaUltimoMov >= mFecha_Inicio And TRABAJADOR.FechaUltimoMov <= mFecha_Final Then
                        mFecha_Inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    ' DataTable.Select expression: the trimmed worker key is quoted, and both
                    ' window ends are inclusive #month/day/year# literals.
                    Dim mCriterio_Busqueda As String = "(cve146='" + TRABAJADOR.Clave.Trim + "') and (fha194>=#" & Format(mFecha_Inicio, "MM/dd/yyyy") & "# and fha194<=#" & Format(mFecha_Final, "MM/dd/yyyy") & "#) and (tipo ='X')"
                    Dim movimiento() As DataRow = gdtAUSENTISMOSc.Select(mCriterio_Busqueda)

                    mtotal_movimientos = movimiento.Length
                    CONCEPTOS.Item("DIASX").Total = mtotal_movimientos
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_DIASX_DiasDescansoXVacaciones, but on gdtVACACIONES rows with CLAVE_AUSENTISMO
    ''' 'V' and with TipoCorteVacaciones choosing the window. It runs whatever PagoVigencia holds,
    ''' so an uncaptured DVAC is always overwritten, with 0 when no rows match.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mtotal_movimientos As Integer = 0

            If CONCEPTOS.Item("DVAC").Capturado Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
            Else

                Dim mFecha_Inicio As Date
                Dim mFecha_Final As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFecha_Inicio = PERIODO.FechaCorteInicial
                    mFecha_Final = PERIODO.FechaCorteFinal
                Else
                    mFecha_Inicio = PERIODO.FechaInicial
                    mFecha_Final = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFecha_Inicio And TRABAJADOR.FechaUltimoMov <= mFecha_Final Then
                    mFecha_Inicio = TRABAJADOR.FechaUltimoMov
                End If

                Dim mCriterio_Busqueda As String = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and (FECHA>=#" & Format(mFecha_Inicio, "MM/dd/yyyy") & "# and FECHA<=#" & Format(mFecha_Final, "MM/dd/yyyy") & "#) and (CLAVE_AUSENTISMO ='V')"
                Dim movimiento() As DataRow = gdtVACACIONES.Select(mCriterio_Busqueda)

                mtotal_movimientos = movimiento.Length

                CONCEPTOS.Item("DVAC").Total = mtotal_movimientos
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives DNOM from worked days, the SEPD total and the vacation and absence totals already in
    ''' CONCEPTOS, so those entries must be filled before it runs. A captured DNOM sets both DNOM
    ''' and DVIG to its Cap1. Otherwise a captured DVIG is copied from DVIG's Total, which
    ''' c_DVIG_DiasTrabajados sets to Cap1 when captured.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mtotal_descuentos As Double = 0
        Dim mtotal_descuentos1 As Double = 0
        Dim mdias_trabajador As Double = 0
        ' Declared outside the Try so the Catch message can include the worker key.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DNOM").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1
            Else
                If CONCEPTOS.Item("DVIG").Capturado Then
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In "SI" mode both discount accumulators are still 0, so the net result
                        ' is DiasTrabajados minus DVAC plus SEPD, e.g. 6 - 1 + 1 = 6. No 6-day cap
                        ' and no absence deduction apply in this branch.
                        CONCEPTOS.Item("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                        mdias_trabajador = CONCEPTOS.Item("DNOM").Total
                        CONCEPTOS.Item("DNOM").Total = mdias_trabajador - (mtotal_descuentos + mtotal_descuentos1) + CONCEPTOS.Item("SEPD").Total()
                    Else
                        ' In the other mode the starting figure is worked days plus SEPD, minus
                        ' vacation and DIASC days.
                        mdias_trabajador = TRABAJADOR.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
                        mtotal_descuentos = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                        mtotal_descuentos1 = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total() + CONCEPTOS.Item("DIASM").Total() + CONCEPTOS.Item("DIAST").Total() + CONCEPTOS.Item("DIASO").Total() + CONCEPTOS.Item("DIASP").Total() + CONCEPTOS.Item("DIASR").Total() + CONCEPTOS.Item("DIASS").Total()
                        CONCEPTOS.Item("DNOM").Total = mdias_trabajador - mtotal_descuentos
                        ' The cap for categories starting with "S" is applied before absences are
                        ' deducted below: 7 worked + 1 SEPD - 1 DVAC = 7, capped to 6, and a DAUS
                        ' of 2 then leaves 4.
                        If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS.Item("DNOM").Total > 6.0 Then CONCEPTOS.Item("DNOM").Total = 6.0
                        If CONCEPTOS.Item("DNOM").Total < 0.0 Then CONCEPTOS.Item("DNOM").Total = 0.0

                        ' Each absence total is copied into its Cap1. Because
                        ' c_DINCAP_DiasIncapacidad and c_DAUS_DiasAusentismos treat a nonzero Cap1
                        ' as captured, running them after this keeps these values instead of
                        ' reloading them from the worker.
                        CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                        CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                        CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                        CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total()
                        CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total()
                        CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total()
                        CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total()
                        CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total()

                        ' DAUS receives the sum of the eight absence types as both Cap1 and Total,
                        ' and that Total is then deducted from DNOM.
                        CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1

                        CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                        CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total() + CONCEPTOS.Item("DIASO").Total() + CONCEPTOS.Item("DIASP").Total() + CONCEPTOS.Item("DIASR").Total() + CONCEPTOS.Item("DIASS").Total()

                        CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total()
                    End If
                End If
            End If

            ' This floor also covers the captured and copied branches, so a negative Cap1 yields a
            ' DNOM of 0 while DVIG keeps the negative figure.
            If CONCEPTOS.Item("DNOM").Total < 0.0 Then
                CONCEPTOS.Item("DNOM").Total = 0.0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to entry 49 the totals of the type P concepts listed in
    ''' gPARAMS02.ConceptosPrevisionSocial, then mirrors the sum into EX49. It adds onto whatever 49
    ''' already holds and never resets it, so that total must hold the intended starting value
    ''' before the call.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Valor_Texto As String
            Dim mdias_trabajados As Integer
            Dim mvalor_dia_SalarioMinimo, msalario_minimo As Double

            mdias_trabajados = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
            mvalor_dia_SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            msalario_minimo = mvalor_dia_SalarioMinimo * mdias_trabajados
            msalario_minimo = Decimal.Truncate(msalario_minimo)
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS

                Valor_Texto = "," & concepto.Clave.Trim & ","

                ' Each list entry is matched as the whole key between commas, the last entry in
                ' ConceptosPrevisionSocial included. Only type "P" concepts count.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", Valor_Texto) And concepto.TipoConcepto.Trim() = "P") <> 0 Then
                    CONCEPTOS.Item("49").Total = CONCEPTOS.Item("49").Total + concepto.Total
                End If
            Next

            ' EX49 simply mirrors the accumulated 49 total.
            CONCEPTOS.Item("EX49").Total = CONCEPTOS.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes DVAC from the worker's DiasVacaciones instead of counting vacation rows, so it shares
    ''' that entry with c_DVAC_DiasDeVacaciones, and when both write, the later write stands. It
    ''' only ever writes nonzero values: a captured Cap1 of 0, or an uncaptured count of 0 or less,
    ''' leaves the existing DVAC total in place.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mtotal_movimientos As Integer = 0

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVAC").Capturado Then
                If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                mtotal_movimientos = TRABAJADOR.DiasVacaciones

                If mtotal_movimientos > 0 Then
                    CONCEPTOS.Item("DVAC").Total = mtotal_movimientos
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG to worked days minus the first group of leave days, then applies category limits
    ''' and a floor of 0. A captured DVIG takes its Cap1 unchanged, without those limits.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Nothing assigned to a Double gives 0.
        Dim mTotalMovimientoGrupo1 As Double = Nothing
        Dim mTotalMovimientoGrupo2 As Double = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                'SUMAMOS CONCEPTOS CON FACTOR DIVISOR 
                mTotalMovimientoGrupo1 = CONCEPTOS.Item("DVAC").Total + _
                                         CONCEPTOS.Item("DIASC").Total() + _
                                         CONCEPTOS.Item("DPXP").Total() + _
                                         CONCEPTOS.Item("DMAT").Total() + _
                                         CONCEPTOS.Item("DDEF").Total()

                'SUMAMOS CONCEPTOS CON FACTOR DIVISOR 
                mTotalMovimientoGrupo2 = CONCEPTOS.Item("DIASF").Total() + _
                                         CONCEPTOS.Item("DIASO").Total() + _
                                         CONCEPTOS.Item("DIASP").Total() + _
                                         CONCEPTOS.Item("DIASR").Total() + _
                                         CONCEPTOS.Item("DIASS").Total()

                ' For example, 15 worked days with 2 vacation days and 1 DMAT day gives 12.
                CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mTotalMovimientoGrupo1

                If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS.Item("DVIG").Total > 6.0 Then CONCEPTOS.Item("DVIG").Total = 6.0

                ' Only in "NO" mode, a category starting with "Q" whose second-group absences sum
                ' to 15 or more gets DVIG set to exactly 15, replacing the subtraction above. The
                ' second group is used nowhere else.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And mTotalMovimientoGrupo2 >= 15.0 Then CONCEPTOS.Item("DVIG").Total = 15.0
                End If
                If CONCEPTOS.Item("DVIG").Total < 0.0 Then CONCEPTOS.Item("DVIG").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets SEPD to one sixth of DVIG plus DPXP, DMAT, DDEF and DVAC, whatever the capture flag
    ''' says. In "NO" mode it also rescales several absence totals and rebuilds DAUS. DVIG and DVAC
    ''' must already be set, and c_DNOM_DiasDeNomina reads the result.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSEPD As Object = 0
        Dim mtotal_movimientos As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing

        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Both modes use the same formula: DVIG 5 plus DVAC 1 gives 6 / 6 = 1 seventh day,
                ' and 4 such days give about 0.667.
                mSEPD = (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPXP").Total + CONCEPTOS.Item("DMAT").Total() + CONCEPTOS.Item("DDEF").Total() + CONCEPTOS.Item("DVAC").Total()) / 6
            Else
                mSEPD = (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPXP").Total + CONCEPTOS.Item("DMAT").Total() + CONCEPTOS.Item("DDEF").Total() + CONCEPTOS.Item("DVAC").Total()) / 6
            End If
            ' Cap1 and Total both hold the result.
            CONCEPTOS.Item("SEPD").Cap1 = mSEPD
            CONCEPTOS.Item("SEPD").Total = mSEPD

            ' Each of DIASF, DIASP, DIASR, DIASS, DIASC and DIASX is multiplied by the worker's
            ' FACTOR_SD when it is at least 1, and reset to 0 when it is below 1, so a half day is
            ' dropped; 2 days with factor 1.5 become 3. The stored totals are scaled in place, so
            ' a second call scales them again, and methods that read these totals see scaled or
            ' unscaled values depending on whether they run after or before this one.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS.Item("DIASF").Total = IIf(CONCEPTOS.Item("DIASF").Total() >= 1.0, CONCEPTOS.Item("DIASF").Total() * TRABAJADOR.FACTOR_SD, 0)
                CONCEPTOS.Item("DIASP").Total = IIf(CONCEPTOS.Item("DIASP").Total() >= 1.0, CONCEPTOS.Item("DIASP").Total() * TRABAJADOR.FACTOR_SD, 0)
                CONCEPTOS.Item("DIASR").Total = IIf(CONCEPTOS.Item("DIASR").Total() >= 1.0, CONCEPTOS.Item("DIASR").Total() * TRABAJADOR.FACTOR_SD, 0)
                CONCEPTOS.Item("DIASS").Total = IIf(CONCEPTOS.Item("DIASS").Total() >= 1.0, CONCEPTOS.Item("DIASS").Total() * TRABAJADOR.FACTOR_SD, 0)
                CONCEPTOS.Item("DIASC").Total = IIf(CONCEPTOS.Item("DIASC").Total() >= 1.0, CONCEPTOS.Item("DIASC").Total() * TRABAJADOR.FACTOR_SD, 0)
                CONCEPTOS.Item("DIASX").Total = IIf(CONCEPTOS.Item("DIASX").Total() >= 1.0, CONCEPTOS.Item("DIASX").Total() * TRABAJADOR.FACTOR_SD, 0)

                ' DAUS is rebuilt from the eight absence totals; DINCAP, DIASM, DIAST and DIASO
                ' among them are not rescaled above, and the scaled DIASC and DIASX are not part
                ' of DAUS.
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total() + CONCEPTOS.Item("DIASO").Total() + CONCEPTOS.Item("DIASP").Total() + CONCEPTOS.Item("DIASR").Total() + CONCEPTOS.Item("DIASS").Total()
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads DAUS from the worker's DiasAusentismo unless Cap1 is nonzero or the entry is flagged
    ''' as captured. A nonzero Cap1 counts as a capture even without the flag, and that includes the
    ''' Cap1 that c_DNOM_DiasDeNomina writes in "NO" mode.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DAUS").Cap1 <> 0 Or CONCEPTOS.Item("DAUS").Capturado Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1

            Else
                CONCEPTOS.Item("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's type PE rows dated within the period's calendar dates, one day per row,
    ''' from the table GetAusentismos returns. Unlike the other counters it ignores cut dates and
    ''' the last-movement date. When the table is Nothing, the count keeps its default of 0 and DPE
    ''' is set to 0.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mtotal_movimientos As Integer

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim movimientos As DataTable = TRABAJADOR.GetAusentismos
            If movimientos IsNot Nothing Then
                ' This filter uses #MM/dd/yyyy# date literals, as the other tables do. Only "PE"
                ' rows in the period count.
                Dim mCriterio_Busqueda As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & _
                "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                "(tipo_ausentismo IN ('PE'))"
                Dim movimiento() As DataRow = movimientos.Select(mCriterio_Busqueda)

                mtotal_movimientos = movimiento.Length
            End If

            CONCEPTOS.Item("DPE").Total = mtotal_movimientos


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC on every call, with no capture check.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as c_DAUS_DiasAusentismos: a nonzero Cap1 or the capture flag keeps Cap1, and
    ''' otherwise the worker's DiasIncapacidad is loaded.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DINCAP").Cap1 <> 0 Or CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1


            Else
                CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision as a sum of components, each a daily base times a day
    ''' count times a percentage rate. It stores the sum in PIMSP and two of the components alone in
    ''' PROIV and PROCV. Rates come from the latest dbPORCIMSS row dated on or before the period
    ''' start and from the worker's gdtREgPATRONALES row, while DAUS, DINCAP and SueldoIntegrado
    ''' supply the other inputs.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcotizacion_fija As Double
            Dim mexcedente_3_SM As Double
            Dim mcotizacion_en_dinero As Double
            Dim mpres_especies_emp As Double
            Dim minvalidez As Double
            Dim mrev_retiro As Double
            Dim mguarderia As Double
            Dim mcesantia As Double
            Dim mAPINF As Double
            Dim mprimas_trabajo As Double
            ' Three times this figure is the threshold for the excess component, and 25 times it
            ' switches two components to a capped base.
            Dim mSalario_Minimo As Double = gPARAMS02.SalarioMinimoDf
            Dim mSalario_Minimo25 As Double = mSalario_Minimo * 25
            Dim mSalario_Minimo3 As Double = mSalario_Minimo * 3
            Dim mtotales_dias_mes As Integer
            ' Periods whose category starts with "S" add one day to every day count below.
            Dim mAUMENTO_QUINCENA As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim mRegistro_Patronal() As DataRow
            Dim mdias_falta_asistencia As Integer
            Dim cvp As Double
            Dim crpp As Double
            Dim pdp As Double
            Dim guard As Double
            Dim ivp As Double
            Dim retiro As Double
            Dim cpp As Double
            Dim cfp As Double
            Dim cvst As Double
            Dim ivst As Double
            Dim factor_riesgo As Double
            Dim mtotal_dia_riesgo As Double
            Dim mdias_ausentismos As Integer, mtotal_ausentismos_provision As Double
            Dim dias_incap As Integer
            mdias_falta_asistencia = 0
            mtotales_dias_mes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial)) ' ** Dias Del Mes
            ' ** Busca las Cuotas IMSS mas Recientes
            Dim mTiposCuotas() As DataRow = dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' With no row dated on or before the period start, every quota rate stays 0, so only
            ' the cesantia component, which uses the employer registry rate, can be nonzero. The
            ' cfp through ivst columns are read without a DBNull check, so a null there raises an
            ' exception that the Catch reports, leaving PROIV, PROCV and PIMSP unchanged. The
            ' retiro, cvp and APINF columns default to 0 when null.
            If mTiposCuotas.Length > 0 Then
                Dim mTiposCuotasRow As DataRow = mTiposCuotas(0)

                cfp = mTiposCuotasRow("cfp")
                cpp = mTiposCuotasRow("cpp")
                pdp = mTiposCuotasRow("pdp")
                crpp = mTiposCuotasRow("crpp")
                ivp = mTiposCuotasRow("ivp")
                guard = mTiposCuotasRow("guard")
                ivst = mTiposCuotasRow("ivst")

                retiro = IIf(Not IsDBNull(mTiposCuotasRow("retiro")), mTiposCuotasRow("retiro"), 0)

                cvp = IIf(Not IsDBNull(mTiposCuotasRow("cvp")), mTiposCuotasRow("cvp"), 0)
                factor_riesgo = IIf(Not IsDBNull(mTiposCuotasRow("APINF")), mTiposCuotasRow("APINF"), 0)
            End If
            ' dias_incap holds DAUS minus DINCAP and mdias_ausentismos holds DINCAP. Both are
            ' Integers, so fractional totals, such as those scaled by FACTOR_SD, are rounded when
            ' assigned, with .5 going to the even number.
            dias_incap = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DINCAP").Total
            mdias_ausentismos = CONCEPTOS.Item("DINCAP").Total

            ' The first row for the worker supplies RIESGO_TRABAJO, which mcesantia holds as a
            ' percentage rate until it is reused below for the amount.
            mRegistro_Patronal = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")
            If (mRegistro_Patronal.Length > 0) Then
                Dim mRegistro_Patronal_Row As DataRow = mRegistro_Patronal(0)
                mcesantia = mRegistro_Patronal_Row("RIESGO_TRABAJO")
            Else
                mcesantia = 0
            End If
            '=================================================================================================
            mcotizacion_fija = mSalario_Minimo * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - mdias_ausentismos) * (cfp / 100)

            ' The first four components count Dias plus the S day minus DINCAP, and the rest also
            ' subtract dias_incap, which amounts to Dias plus the S day minus DAUS. For example,
            ' Dias 7, category S, DINCAP 2 and DAUS 3 give 6 and 5 days. mdias_falta_asistencia
            ' stays 0 throughout.
            If TRABAJADOR.SueldoIntegrado > mSalario_Minimo3 Then
                ' Only the part of SueldoIntegrado above three minimum wages counts: minimum 100,
                ' SueldoIntegrado 450, 6 days and cpp 1.1 give 150 × 6 × 0.011 = 9.9.
                mexcedente_3_SM = ((TRABAJADOR.SueldoIntegrado - mSalario_Minimo3) * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - mdias_ausentismos)) * (cpp / 100)
            Else
                mexcedente_3_SM = 0
            End If
            mpres_especies_emp = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - mdias_ausentismos) * (pdp / 100)
            minvalidez = (TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - mdias_ausentismos) * (crpp / 100))
            ' mcesantia still holds the registry rate on the right-hand side and is overwritten
            ' with the amount.
            mcesantia = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - (mdias_ausentismos + dias_incap)) * (mcesantia / 100) ' EXIGENCIA PATRONAL
            ' At or above 25 minimum wages, the base becomes mSalario_Minimo times ivst instead of
            ' SueldoIntegrado; mAPINF below switches the same way.
            If TRABAJADOR.SueldoIntegrado >= mSalario_Minimo25 Then
                mrev_retiro = mSalario_Minimo * ivst * (PERIODO.Dias + mAUMENTO_QUINCENA - (mdias_ausentismos + dias_incap)) * (ivp / 100)
            Else

                mrev_retiro = (TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - (mdias_ausentismos + dias_incap)) * (ivp / 100))
            End If
            mguarderia = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - (mdias_ausentismos + dias_incap)) * (guard / 100)
            If TRABAJADOR.SueldoIntegrado >= mSalario_Minimo25 Then
                mAPINF = mSalario_Minimo * ivst * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - (mdias_ausentismos + dias_incap)) * (cvp / 100)
                mcotizacion_en_dinero = mSalario_Minimo * ivst * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + mdias_falta_asistencia) * (factor_riesgo / 100)
            Else
                mAPINF = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mAUMENTO_QUINCENA + mdias_falta_asistencia - (mdias_ausentismos + dias_incap)) * (cvp / 100)
                mcotizacion_en_dinero = TRABAJADOR.SueldoIntegrado * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + mdias_falta_asistencia) * (factor_riesgo / 100)
            End If

            ' PIMSP adds eight components: mcotizacion_fija, mexcedente_3_SM, mpres_especies_emp,
            ' minvalidez, mrev_retiro, mguarderia, mcesantia and mAPINF.
            CONCEPTOS.Item("PROIV").Total = mrev_retiro
            CONCEPTOS.Item("PROCV").Total = mAPINF
            CONCEPTOS.Item("PIMSP").Total = mcotizacion_fija + mexcedente_3_SM + mpres_especies_emp + minvalidez + mrev_retiro + mguarderia + mcesantia + mAPINF

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try
    End Function

End Class
