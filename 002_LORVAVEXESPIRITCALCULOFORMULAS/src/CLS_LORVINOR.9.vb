' Works out the day-count payroll concepts for one worker in one period, and the exempt and taxed
' split of social-welfare pay ("49"). Every result goes into the Total, and sometimes the Cap1, of
' named entries in mCONCEPTOS; none of these Functions returns a value. The counting methods read
' rows from the global table gdtAUSENTISMOSc or from the worker's own absence table. The derived
' methods (DVIG, DNOM, SEPD, 49) read totals that other methods wrote, so the order of calls
' decides what they see. Each method catches any exception, shows it in a MessageBox and carries
' on, so a failure leaves earlier totals as they were.
Imports System.Math
Imports System.Windows.Forms

Imports Minetra

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's type 'C' absence rows that fall in the period window and writes the
    ''' count to DIASC. A captured DIASC (Capturado) skips the count and uses Cap1 instead. When
    ''' gPARAMS02.PagoVigencia is anything other than "NO", nothing is written and DIASC.Total keeps
    ''' its previous value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFecInicial As Date
        Dim mFecFinal As Date
        Dim mCuantos As Integer
        Dim cAus() As DataRow
        Dim cFiltro As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                    mCuantos = 0
                    ' A captured value always wins, and Exit Function returns before any window or
                    ' filter is built.
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                        Exit Function
                    End If
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' TipoCorteAusentismo "A" counts absences over the period's cut dates; any
                        ' other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFecInicial = mPERIODO1.FechaCorteInicial
                            mFecFinal = mPERIODO1.FechaCorteFinal
                        Else
                            mFecInicial = mPERIODO1.FechaInicial
                            mFecFinal = mPERIODO1.FechaFinal
                        End If
                        ' A last movement inside the window moves the window start to that date.
                        ' For example, with a window of 01/03 to 07/03 and FechaUltimoMov of
                        ' 04/03, only rows dated 04/03 to 07/03 are counted. A movement outside
                        ' the window leaves it unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= mFecInicial And mTRABAJADOR.FechaUltimoMov <= mFecFinal Then
                            mFecInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' The dates go into the filter as quoted dd/MM/yyyy text, not as #date#
                        ' literals like the ones in c_DPE_DiasPermisoEspecial.
                        cFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                        cAus = gdtAUSENTISMOSc.Select(cFiltro)
                        ' Each matching row counts as one day, so two rows on the same date count
                        ' as two.
                        mCuantos = cAus.Length
                        .Item("DIASC").Total = mCuantos
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_DIASC_DiasPermisoConSueldo, but counts type 'D' rows into DDESC.
    ''' c_DDESC_DiasDescanso also writes DDESC, so whichever of the two runs last decides the value.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFecInicial As Date
        Dim mFecFinal As Date
        Dim mCuantos As Integer
        Dim cAus() As DataRow
        Dim cFiltro As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                    mCuantos = 0
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                        Exit Function
                    End If
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFecInicial = mPERIODO1.FechaCorteInicial
                            mFecFinal = mPERIODO1.FechaCorteFinal
                        Else
                            mFecInicial = mPERIODO1.FechaInicial
                            mFecFinal = mPERIODO1.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFecInicial And mTRABAJADOR.FechaUltimoMov <= mFecFinal Then
                            mFecInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        cFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                        cAus = gdtAUSENTISMOSc.Select(cFiltro)
                        mCuantos = cAus.Length
                        .Item("DDESC").Total = mCuantos
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_DIASC_DiasPermisoConSueldo, but counts type 'X' rows into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFecInicial As Date
        Dim mFecFinal As Date
        Dim mCuantos As Integer
        Dim cAus() As DataRow
        Dim cFiltro As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                    mCuantos = 0
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                        Exit Function
                    End If
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFecInicial = mPERIODO1.FechaCorteInicial
                            mFecFinal = mPERIODO1.FechaCorteFinal
                        Else
                            mFecInicial = mPERIODO1.FechaInicial
                            mFecFinal = mPERIODO1.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFecInicial And mTRABAJADOR.FechaUltimoMov <= mFecFinal Then
                            mFecInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        cFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                        cAus = gdtAUSENTISMOSc.Select(cFiltro)
                        mCuantos = cAus.Length
                        .Item("DIASX").Total = mCuantos
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    'DIAS DE VACACIONES
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'V' rows into DVAC. Unlike the sibling counters, it has no Capturado check
        ' and no PagoVigencia gate, so it always overwrites DVAC.Total. c_DIAS_DiasVacaciones also
        ' writes DVAC.
        Dim mFecInicial As Date
        Dim mFecFinal As Date
        Dim mCuantos As Integer
        Dim cAus() As DataRow
        Dim cFiltro As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                    mCuantos = 0
                    ' This window is chosen by TipoCorteVacaciones, not TipoCorteAusentismo, so
                    ' vacations and other absences can use different date ranges.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        mFecInicial = mPERIODO1.FechaCorteInicial
                        mFecFinal = mPERIODO1.FechaCorteFinal
                    Else 'Si es pago Normal entonces se pagan las vacaciones del periodo que se esta calculando
                        mFecInicial = mPERIODO1.FechaInicial
                        mFecFinal = mPERIODO1.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= mFecInicial And mTRABAJADOR.FechaUltimoMov <= mFecFinal Then
                        mFecInicial = mTRABAJADOR.FechaUltimoMov
                    End If
                    cFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecFinal, "dd/MM/yyyy") & "') and (tipo ='V')"
                    cAus = gdtAUSENTISMOSc.Select(cFiltro)
                    mCuantos = cAus.Length
                    .Item("DVAC").Total = mCuantos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payroll days (DNOM) from the worker's days worked minus vacation-type days plus
    ''' the seventh-day value (SEPD). Under PagoVigencia "NO" it also caps DNOM, copies the absence
    ''' totals into Cap1 and rebuilds DAUS. It reads DVAC, DIASC, SEPD, DVIG and the absence
    ''' concepts, so those must already be filled in for the result to include them.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDIAS_VAC As Double = 0
        Dim mDIAS_AUS As Double = 0
        Dim mDIAS_TRAB As Double = 0
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    ' A captured DNOM sets both DNOM and DVIG to Cap1 and skips every other step.
                    If .Item("DNOM").Capturado = True Then
                        .Item("DNOM").Total = .Item("DNOM").Cap1
                        .Item("DVIG").Total = .Item("DNOM").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "SI" Then
                            ' Under vigencia pay, mDIAS_VAC and mDIAS_AUS are still 0 when the
                            ' next line runs, so DNOM = DiasTrabajados - DVAC + SEPD. Example: 7 -
                            ' 2 + 1 = 6.
                            .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            mDIAS_TRAB = .Item("DNOM").Total
                            .Item("DNOM").Total = mDIAS_TRAB - (mDIAS_VAC + mDIAS_AUS) + .Item("SEPD").Total
                        Else
                            ' Payroll type "1" with more than 6 valid days starts from a base of
                            ' 6; otherwise the base is the days worked. SEPD is added to either
                            ' base.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (.Item("DVIG").Total > 6) Then
                                mDIAS_TRAB = 6 + .Item("SEPD").Total
                            Else
                                mDIAS_TRAB = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                            End If
                            mDIAS_VAC = .Item("DVAC").Total + .Item("DIASC").Total
                            mDIAS_AUS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' Only vacation and paid-leave days (DVAC + DIASC) are taken off here.
                            ' Example: base 7 + SEPD 1 = 8, minus DVAC 2 = 6, which the type "1"
                            ' cap below leaves at 6.
                            .Item("DNOM").Total = mDIAS_TRAB - mDIAS_VAC
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (.Item("DNOM").Total > 6) Then
                                .Item("DNOM").Total = 6
                            End If
                            If .Item("DNOM").Total < 0 Then
                                .Item("DNOM").Total = 0
                            End If

                            ' Copies each absence Total into its Cap1. Later changes to Total,
                            ' such as the 1.1666 scaling in c_SEPD_SeptimoDia, do not change these
                            ' copies. A nonzero DINCAP or DAUS Cap1 then makes
                            ' c_DINCAP_DiasIncapacidad or c_DAUS_DiasAusentismos use Cap1 on later
                            ' calls.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            ' DAUS.Cap1 sums only five concepts (F, O, P, R, S) and leaves out
                            ' DINCAP, DIASM and DIAST.
                            .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' This is inside the branch for PagoVigencia not equal to "SI", so
                            ' DVIG copies DNOM only when the setting is exactly "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then

                                .Item("DVIG").Total = .Item("DNOM").Total
                            End If

                            ' Replaces the five-concept DAUS total set just above with the sum of
                            ' all eight absence concepts, so DAUS.Cap1 and DAUS.Total differ by
                            ' DINCAP + DIASM + DIAST.
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        End If
                        ' This final floor at zero also covers the vigencia branch, which has no
                        ' floor of its own.
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the social-welfare concepts into "49" and splits that sum into an exempt part,
    ''' capped at minimum wage times the period's days, and a taxed part. The exempt part is added
    ''' to EXEN and the taxed part to PGR1, and both running totals are accumulated rather than
    ''' reset.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim tPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasPeriodo As Integer = 0
            Dim mExentoSMDF_Aplicado As Double = 0
            Dim mSalarioMinimo As Double = 0
            Dim mLimiteExento As Double = 0

            With mCONCEPTOS
                ' The period's days are payroll days plus DPEND, so DNOM must already be
                ' calculated.
                mDiasPeriodo = .Item("DNOM").Total + .Item("DPEND").Total
                mSalarioMinimo = GetSalarioMinimo_(tTRABAJADOR, tPERIODO)
                mLimiteExento = mSalarioMinimo * mDiasPeriodo
                ' The limit is cut to whole units. Example: a minimum wage of 100.5 times 7 days
                ' gives 703.5, which becomes 703.
                mLimiteExento = Decimal.Truncate(mLimiteExento)
                ' Adds each listed concept onto whatever "49" already holds. Calling this method
                ' twice in one calculation adds the concepts again and also adds to EXEN and PGR1
                ' again.
                For Each mPrevision As Object In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(mPrevision).Total
                Next
                ' The exempt part is the lower of the total and the limit. Example: a total of 900
                ' with a limit of 703 gives EX49 703, and the remaining 197 goes to PGR1 and to
                ' "49".Gravado.
                mExentoSMDF_Aplicado = IIf(.Item("49").Total <= mLimiteExento, .Item("49").Total, mLimiteExento)
                .Item("EX49").Total = mExentoSMDF_Aplicado
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = mExentoSMDF_Aplicado
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC from a nonzero captured Cap1, or otherwise from the worker's DiasVacaciones when
    ''' that is positive. In every other case DVAC.Total is left as it was, including a captured
    ''' Cap1 of 0. c_DVAC_DiasDeVacaciones also writes DVAC, so the order of the two calls matters.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDiasVacaciones As Integer = 0
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    'Si pago por dias de vacaciones
                    If (.Item("DVAC").Capturado = True) Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        mDiasVacaciones = mTRABAJADOR.DiasVacaciones
                        If mDiasVacaciones > 0 Then
                            .Item("DVAC").Total = mDiasVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the valid days (DVIG) as days worked minus vacation, paid-leave, rest and DPXP
    ''' days. It caps the result for weekly type "1", takes off absences under PagoVigencia "NO",
    ''' and floors the result at zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDIAS_VAC As Double = 0
        Dim mDIAS_AUS As Double = 0
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    If .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        mDIAS_VAC = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DDESC").Total + .Item("DPXP").Total
                        mDIAS_AUS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mDIAS_VAC
                        ' Type "1" is capped at 6 before absences are considered. Example: 7
                        ' worked days - 1 DVAC = 6.
                        If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (.Item("DVIG").Total > 6) Then .Item("DVIG").Total = 6

                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' With 6 or more absence days on type "1", or 15 or more on type "2",
                            ' DVIG is set to 6 or 15 rather than reduced. Otherwise absences are
                            ' subtracted: 6 - 2 absences = 4.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (mDIAS_AUS >= 6) Then
                                .Item("DVIG").Total = 6
                            ElseIf (mTRABAJADOR.ClaveTipoNomina.Trim = "2") And (mDIAS_AUS >= 15) Then
                                .Item("DVIG").Total = 15
                            Else
                                .Item("DVIG").Total -= mDIAS_AUS
                            End If
                        End If

                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day concept from a sixth of DNOM (in Cap1) and a sixth of DVIG (in Total).
    ''' Under PagoVigencia "NO" with fewer than 7 absence days, it multiplies each absence and
    ''' vacation total by 1.1666 and rebuilds DAUS; otherwise it sets DAUS to 7. c_DNOM_DiasDeNomina
    ''' adds SEPD.Total, so the order of calls decides whether DNOM includes this value.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCuantos As Integer = 0
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    Dim mMontoHorasSemanales As Object = If(gPARAMS02.PagoVigencia = "NO", .Item("DNOM").Total / 6, .Item("DVIG").Total / 6)
                    .Item("SEPD").Cap1 = (.Item("DNOM").Total / 6)
                    ' Example: DVIG 6 gives SEPD.Total 1, and DNOM 3 gives SEPD.Cap1 0.5.
                    .Item("SEPD").Total = (.Item("DVIG").Total / 6)
                    ' Both conditions are always evaluated (And, not AndAlso). DAUS.Total is the
                    ' value that c_DNOM_DiasDeNomina or c_DAUS_DiasAusentismos left.
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                        ' A total of 1 or more is multiplied by 1.1666, and anything below 1,
                        ' including fractions such as 0.5, becomes 0. Example: DIASF 2 becomes
                        ' 2.3332. DINCAP is not scaled but is still included in the DAUS sum
                        ' below.
                        .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * 1.1666, 0)
                        .Item("DIASM").Total = IIf(.Item("DIASM").Total >= 1, .Item("DIASM").Total * 1.1666, 0)
                        .Item("DIAST").Total = IIf(.Item("DIAST").Total >= 1, .Item("DIAST").Total * 1.1666, 0)
                        .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * 1.1666, 0)
                        .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * 1.1666, 0)
                        .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * 1.1666, 0)
                        .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * 1.1666, 0)
                        .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * 1.1666, 0)
                        .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * 1.1666, 0)
                        .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * 1.1666, 0)
                        .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * 1.1666, 0)
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        ' Any other case, including PagoVigencia "SI", sets DAUS to 7 and leaves
                        ' every absence total unscaled.
                        .Item("DAUS").Total = 7
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DAUS.Cap1 when it is nonzero or captured, and otherwise the worker's DiasAusentismo.
    ''' c_DNOM_DiasDeNomina writes DAUS.Cap1, so after that method runs, a nonzero copy takes
    ''' precedence here.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If (.Item("DAUS").Cap1 <> 0) Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's 'PE' absences between the period's start and end dates and writes the
    ''' count to DPE. It uses neither the cut dates nor the last-movement adjustment of the other
    ''' counters.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTmp As DataTable
        Dim mCuantos As Integer
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    Dim mDatos() As DataRow
                    Dim mFiltro As String

                    System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO1.FechaInicial & "   FechaFinal : " & mPERIODO1.FechaFinal)
                    mTmp = mTRABAJADOR.GetAusentismos

                    ' When GetAusentismos returns Nothing, mCuantos keeps its Integer default of
                    ' 0, so DPE becomes 0.
                    If Not mTmp Is Nothing Then
                        'FECHA_AUSENTISMO ,TIPO_AUSENTISMO 
                        mFiltro = "(fecha_ausentismo>=#" & Format(mPERIODO1.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO1.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                        mDatos = mTmp.Select(mFiltro)
                        mCuantos = mDatos.Length
                    End If

                    System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO1.FechaInicial & "   FechaFinal : " & mPERIODO1.FechaFinal & "  total: " & mCuantos)

                    .Item("DPE").Total = mCuantos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC with no Capturado check, replacing any count
    ''' from c_DDESC_DiasDeDescanso if it runs after that method.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DINCAP.Cap1 when it is nonzero or captured, and otherwise the worker's DiasIncapacidad.
    ''' After c_DNOM_DiasDeNomina copies a nonzero DINCAP total into Cap1, that copy is used here.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If (.Item("DINCAP").Cap1 <> 0) Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
