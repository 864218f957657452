' Partial payroll-formula class that works out day counts, seventh-day adjustments and employer
' provisions for one worker in one period. Every function reads and writes the Total, Cap1, Exento
' and Gravado fields of concepts in a CLS_COLLECTION_CONCEPTOS, looked up by short code. It also
' reads global state: gPARAMS02 settings and the tables gdtVACACIONES, dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION. The functions declare no return type and return
' nothing; results exist only in the collection. Later functions read totals that earlier ones
' write (DAUS, DINCAP, DNOM, DPEND), and c_SEPD_SeptimoDia overwrites absence totals, so call
' order changes results. Each function catches its own exceptions and shows them in a message box,
' then carries on.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.CORE
Imports LORVAVEX.DATA

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG, the days to pay in the period. A captured value is used as is. Otherwise DVIG
    ''' starts from the worker's DiasTrabajados, minus vacation-type days, and then gets category
    ''' caps, the absence handling and the vacation-row deduction in that order.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabajadorCki As CLS_TRABAJADORc
        Dim mDVAC As Double = 0
        Dim mDIAS_NO_PERIODO As Double = 0
        Dim mDiasVacRestadosCant As Integer = 0
        Dim PeriodoCki As CLS_PERIODO
        Dim DiasVacRestarRows() As DataRow
        Dim DiasVacRestarExpr As String
        Try
            TrabajadorCki = mTRABAJADOR
            PeriodoCki = mPERIODO
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' DVAC is read from Cap1, not Total, and is summed with the DIASC, DIASX and
                    ' DPXP totals into one deduction. Example: DiasTrabajados 7, DVAC Cap1 1, the
                    ' other three 0, gives DVIG 6.
                    mDVAC = .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total
                    ' These absence totals are subtracted only when PagoVigencia is "NO".
                    ' c_SEPD_SeptimoDia rewrites several of them, so the values seen here depend
                    ' on whether it has already run.
                    mDIAS_NO_PERIODO = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + _
                                       .Item("DIAST").Total + _
                                       .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + _
                                       .Item("DIASS").Total

                    .Item("DVIG").Total = TrabajadorCki.DiasTrabajados - mDVAC

                    ' Categories starting with "S" are capped at 6 days. Only the first character
                    ' of the trimmed category is checked.
                    If Mid(PeriodoCki.Categoria.Trim, 1, 1) = "S" And .Item("DVIG").Total > 6 Then
                        .Item("DVIG").Total = 6
                    End If

                    ' With PagoVigencia "NO", a large absence count replaces DVIG with the fixed
                    ' value instead of subtracting: 6 for "S" when absences are 6 or more, 15 for
                    ' "Q" when they are 15 or more. Example: "Q", DVIG 15 and 4 absence days gives
                    ' 11.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If Mid(PeriodoCki.Categoria.Trim, 1, 1) = "S" And mDIAS_NO_PERIODO >= 6 Then
                            .Item("DVIG").Total = 6
                        ElseIf Mid(PeriodoCki.Categoria.Trim, 1, 1) = "Q" And mDIAS_NO_PERIODO >= 15 Then
                            .Item("DVIG").Total = 15
                        Else
                            .Item("DVIG").Total -= mDIAS_NO_PERIODO
                        End If
                    End If

                    'descontamos los dias de vacaciones que el trabajador se tomo para no pagarselos doble
                    mDiasVacRestadosCant = 0

                    Dim mFechaCorteInicial As Date
                    Dim mFechaCorteFinal As Date
                    ' TipoCorteVacaciones "A" searches vacation rows between the period's cut-off
                    ' dates; any other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        mFechaCorteInicial = PeriodoCki.FechaCorteInicial
                        mFechaCorteFinal = PeriodoCki.FechaCorteFinal
                    Else
                        mFechaCorteInicial = PeriodoCki.FechaInicial
                        mFechaCorteFinal = PeriodoCki.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, the window starts
                    ' on that date, so vacation days before it are not deducted.
                    If TrabajadorCki.FechaUltimoMov >= mFechaCorteInicial And _
                       TrabajadorCki.FechaUltimoMov <= mFechaCorteFinal Then
                        mFechaCorteInicial = TrabajadorCki.FechaUltimoMov
                    End If

                    ' The filter matches the trimmed worker key, both date bounds inclusive, and
                    ' only absence key 'V'. Dates are inserted as dd/MM/yyyy string literals.
                    DiasVacRestarExpr = "(CLAVE_TRABAJADOR = '" & TrabajadorCki.Clave.Trim & _
                                        "') and (fecha >= '" & Format(mFechaCorteInicial, "dd/MM/yyyy") & _
                                        "' and fecha <='" & Format(mFechaCorteFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                    DiasVacRestarRows = gdtVACACIONES.Select(DiasVacRestarExpr)
                    ' Each matching row counts as one day. Example: DVIG 11 and 2 rows gives 9.
                    ' DVIG is then floored at 0, so it is never negative.
                    mDiasVacRestadosCant = DiasVacRestarRows.Length
                    .Item("DVIG").Total -= mDiasVacRestadosCant
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            ' The message needs TrabajadorCki, which is why it is assigned first inside the Try.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TrabajadorCki.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For "S" categories only, sets SEPD and, when PagoVigencia is "NO" and DAUS is below 7,
    ''' scales each absence concept by mCantSeptimo. Each scaled count is written as a deduction,
    ''' and the scaled value replaces the source total. Running it twice on the same collection
    ''' scales again.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabajadorCki As CLS_TRABAJADORc
        Dim PeriodoCki As CLS_PERIODO
        Dim i As Integer = 0
        Dim mDVIG As Object
        Dim mCantSeptimo As Double
        Dim mDIASF As Double
        Dim mDiasJustificados As Double
        Dim mDiasAusentismos As Double
        Dim K As Integer
        Dim J As Integer

        Try
            TrabajadorCki = mTRABAJADOR
            PeriodoCki = mPERIODO
            With mCONCEPTOS
                ' Every absence count of 1 or more is multiplied by this factor, then passed to
                ' TruncaDecimalesDos with 2. Example: 3 days gives 3.49998 before that call.
                mCantSeptimo = 1.16666

                ' Reset first, so categories other than "S" leave SEPD at 0 rather than keeping a
                ' previous value.
                .Item("SEPD").Total = 0

                If Mid(PeriodoCki.Categoria, 1, 1) = "S" Then
                    If gPARAMS02.PagoVigencia = "NO" Then mDVIG = .Item("DNOM").Total / 6 Else mDVIG = .Item("DVIG").Total / 6
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    ' Total is one sixth of DVIG, or of DNOM when PagoVigencia is "NO". For example,
                    ' 6 days worked gives 1 and 3 days gives 0.5. Cap1 holds the same ratio for DNOM.
                    .Item("SEPD").Total = mDVIG

                    ' DAUS is read here before this block recomputes it at the end. The check
                    ' therefore uses the absence total as it was on entry.
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                        ' Each absence block follows the same pattern. The scaled days go to Cap1
                        ' of the paired 02x concept. Total and Gravado are days × SueldoDiario ×
                        ' -1, and Exento is 0. Example: 2.33 days at 200 gives -466.
                        If .Item("DIASF").Total >= 1 Then
                            mDIASF = .Item("DIASF").Total * mCantSeptimo
                            mDIASF = CLS_TRABAJADORc.TruncaDecimalesDos(mDIASF, 2)
                            .Item("02A").Cap1 = mDIASF
                            .Item("02A").Total = mDIASF * mTRABAJADOR.SueldoDiario * -1
                            .Item("02A").Exento = 0
                            .Item("02A").Gravado = mDIASF * mTRABAJADOR.SueldoDiario * -1
                            ' Overwriting the source total means c_PIMSP_PROVISION_IMSS_,
                            ' c_PINFP_PROVISION_INFONAVIT_ and c_DVIG_DiasTrabajados see scaled
                            ' days if they run afterwards.
                            .Item("DIASF").Total = mDIASF
                        End If

                        ' DIASJ is scaled here and added into DAUS below, but
                        ' c_DVIG_DiasTrabajados does not subtract it.
                        If .Item("DIASJ").Total >= 1 Then
                            mDiasJustificados = .Item("DIASJ").Total * mCantSeptimo
                            mDiasJustificados = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasJustificados, 2)
                            .Item("02L").Cap1 = mDiasJustificados
                            .Item("02L").Total = mDiasJustificados * mTRABAJADOR.SueldoDiario * -1
                            .Item("02L").Exento = 0
                            .Item("02L").Gravado = mDiasJustificados * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASJ").Total = mDiasJustificados
                        End If

                        If .Item("DIASM").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASM").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02C").Cap1 = mDiasAusentismos
                            .Item("02C").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("02C").Exento = 0
                            .Item("02C").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASM").Total = mDiasAusentismos
                        End If

                        If .Item("DIAST").Total >= 1 Then
                            mDiasAusentismos = .Item("DIAST").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02D").Cap1 = mDiasAusentismos
                            .Item("02D").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("02D").Exento = 0
                            .Item("02D").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIAST").Total = mDiasAusentismos
                        End If

                        If .Item("DIASO").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASO").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02E").Cap1 = mDiasAusentismos
                            .Item("02E").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("02E").Exento = 0
                            .Item("02E").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASO").Total = mDiasAusentismos
                        End If

                        If .Item("DIASP").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASP").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02F").Cap1 = mDiasAusentismos
                            .Item("02F").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("02F").Exento = 0
                            .Item("02F").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASP").Total = mDiasAusentismos
                        End If

                        If .Item("DIASR").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASR").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02G").Cap1 = mDiasAusentismos
                            .Item("02G").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("02G").Exento = 0
                            .Item("02G").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASR").Total = mDiasAusentismos
                        End If

                        If .Item("DIASS").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASS").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02H").Cap1 = mDiasAusentismos
                            .Item("02H").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("02H").Exento = 0
                            .Item("02H").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASS").Total = mDiasAusentismos
                        End If

                        ' DIASC and DIASX, unlike the blocks above, store a positive Total while
                        ' Gravado stays negated. Neither is added back into DAUS.
                        If .Item("DIASC").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASC").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02I").Cap1 = mDiasAusentismos
                            .Item("02I").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario
                            .Item("02I").Exento = 0
                            .Item("02I").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASC").Total = mDiasAusentismos
                        End If

                        If .Item("DIASX").Total >= 1 Then
                            mDiasAusentismos = .Item("DIASX").Total * mCantSeptimo
                            mDiasAusentismos = CLS_TRABAJADORc.TruncaDecimalesDos(mDiasAusentismos, 2)
                            .Item("02J").Cap1 = mDiasAusentismos
                            .Item("02J").Total = mDiasAusentismos * mTRABAJADOR.SueldoDiario
                            .Item("02J").Exento = 0
                            .Item("02J").Gravado = mDiasAusentismos * mTRABAJADOR.SueldoDiario * -1
                            .Item("DIASX").Total = mDiasAusentismos
                        End If
                        ' IIf evaluates both branches. Values below 1, including fractions, become
                        ' 0 instead of being scaled.
                        .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * mCantSeptimo, 0)

                        ' DAUS is rebuilt from the now-scaled totals. DINCAP is included but is
                        ' never scaled here.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                              .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TrabajadorCki.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DAUS uses the captured value when Cap1 is non-zero or the concept is flagged as captured.
    ''' Otherwise it takes the worker's DiasAusentismo. A captured 0 is kept as 0.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TrabajadorCki As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = TrabajadorCki.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, both ends inclusive,
    ''' and stores the count in DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ausent As DataTable
        Dim TrabajadorCki As CLS_TRABAJADORc
        Dim nAusvac As Integer
        Dim Periodocki As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mExpr As String
        Try
            TrabajadorCki = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Periodocki = mPERIODO
            MessageBox.Show("FechaInicial : " & Periodocki.FechaInicial & "   FechaFinal : " & Periodocki.FechaFinal)
            ausent = TrabajadorCki.GetAusentismos
            ' When GetAusentismos returns Nothing, nAusvac keeps its default 0, so DPE becomes 0.
            If ausent Is Nothing = False Then
                ' The #...# date literals use the MM/dd/yyyy order that DataTable expressions
                ' expect.
                mExpr = "(fecha_ausentismo>=#" & Format(Periodocki.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                        "(fecha_ausentismo<=#" & Format(Periodocki.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                        "(tipo_ausentismo IN ('PE'))"
                mRows = ausent.Select(mExpr)
                nAusvac = mRows.Length
            End If
            MessageBox.Show("FechaInicial : " & Periodocki.FechaInicial & "   FechaFinal : " & Periodocki.FechaFinal & "  total: " & nAusvac)
            Conceptos("DPE").Total = nAusvac
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC, with no capture override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Conceptos.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as DAUS: a non-zero or captured Cap1 wins; otherwise the worker's DiasIncapacidad
    ''' is used.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision. Each term is a base times days times a rate percent.
    ''' Rates come from the newest dbPORCIMSS row and the risk rate from the worker's
    ''' employer-registration row. PROIV, PROCV and the combined PIMSP are stored.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodocki As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim imssE As Double
            Dim imssIE As Double
            Dim imssSMGDFCFT As Double

            Dim imssGMP As Double
            Dim imssRT As Double = 0
            Dim imssGMSSP As Double
            Dim imssED As Double
            Dim imssIV As Double
            Dim imssRV As Double
            Dim imssCR As Double
            Dim imssCV As Double
            Dim imssAP_NIF As Double
            Dim nNoFaltistas As Integer
            Dim nFaltistas As Integer

            Dim mSMGDF As Double = gPARAMS02.SalarioMinimoDf
            ' Two thresholds come from the minimum wage: 25× marks the upper base, and 3× is where
            ' the surplus term in imssIV starts. Example: minimum 100 gives 2500 and 300.
            Dim mSMGDFCFT As Double = mSMGDF * 25
            Dim mSMGDFC3 As Double = mSMGDF * 3
            Dim mIVST As Double


            Dim mREGPATRPor() As DataRow
            Dim mRegPatrItem As DataRow
            ' Rows are filtered on FECHA against the current time and sorted newest first, so
            ' index 0 is the latest rate set. If no row matches, every rate stays 0 and only the
            ' risk term can be non-zero.
            mREGPATRPor = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

            If mREGPATRPor.Length > 0 Then
                mRegPatrItem = mREGPATRPor(0)
                ' Variables take columns under other names: imssCR gets "ivp" and feeds PROIV, and
                ' imssGMP gets "cvp" and feeds PROCV. The three nullable columns fall back to 0.
                imssIE = CDbl(mRegPatrItem("cfp"))
                imssIV = CDbl(mRegPatrItem("cpp"))
                imssED = CDbl(mRegPatrItem("pdp"))
                imssRV = CDbl(mRegPatrItem("crpp"))
                imssCR = CDbl(mRegPatrItem("ivp"))
                imssCV = CDbl(mRegPatrItem("guard"))
                mIVST = CDbl(mRegPatrItem("ivst"))
                imssAP_NIF = CDbl(IIf(Not IsDBNull(mRegPatrItem("retiro")), mRegPatrItem("retiro"), 0))
                imssGMP = CDbl(IIf(Not IsDBNull(mRegPatrItem("cvp")), mRegPatrItem("cvp"), 0))
                imssE = CDbl(IIf(Not IsDBNull(mRegPatrItem("APINF")), mRegPatrItem("APINF"), 0))
            End If

            ' Both counts are Integer, so fractional totals are rounded on assignment, to even on
            ' a .5 tie. DAUS 2.5 becomes 2 and 3.5 becomes 4.
            nFaltistas = Conceptos.Item("DAUS").Total
            nNoFaltistas = Conceptos.Item("DINCAP").Total

            Dim mREGPATRPatron() As DataRow
            Dim mRegPatrItemPatron As DataRow
            mREGPATRPatron = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = " & "'" & mTRABAJADOR.Clave & "'")

            ' A worker with no registration row gets a risk rate of 0.
            If mREGPATRPatron.Length > 0 Then
                mRegPatrItemPatron = mREGPATRPatron(0)
                imssRT = CDbl(mRegPatrItemPatron("RIESGO_TRABAJO"))
            Else
                imssRT = 0
            End If

            'Provision IMSS

            imssSMGDFCFT = mSMGDF * (Periodocki.Dias - nNoFaltistas) * (imssIE / 100)
            ' Only the part of SueldoIntegrado above 3× minimum is charged. Example: 500
            ' integrated, 300 threshold, 15 days, 1 incapacity day and rate 1.1 gives
            ' (500-300)×14×0.011 = 30.8.
            If mTRABAJADOR.SueldoIntegrado > mSMGDFC3 Then
                imssIV = (mTRABAJADOR.SueldoIntegrado - mSMGDFC3) * (Periodocki.Dias - nNoFaltistas) * (imssIV / 100)
            Else
                imssIV = 0
            End If
            ' These terms discount only incapacity days. The risk, PROIV, CV and PROCV terms below
            ' discount both incapacity and absence days.
            imssED = mTRABAJADOR.SueldoIntegrado * (Periodocki.Dias - nNoFaltistas) * (imssED / 100)
            imssRV = mTRABAJADOR.SueldoIntegrado * (Periodocki.Dias - nNoFaltistas) * (imssRV / 100)
            imssRT = mTRABAJADOR.SueldoIntegrado * (Periodocki.Dias - (nNoFaltistas + nFaltistas)) * (imssRT / 100)

            ' At or above 25× minimum, the base becomes mSMGDF × mIVST instead of the worker's
            ' integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= mSMGDFCFT Then
                imssAP_NIF = mSMGDF * mIVST * (Periodocki.Dias - (nNoFaltistas + nFaltistas)) * (imssCR / 100)
            Else
                imssAP_NIF = mTRABAJADOR.SueldoIntegrado * (Periodocki.Dias - (nNoFaltistas + nFaltistas)) * (imssCR / 100)
            End If

            imssCV = mTRABAJADOR.SueldoIntegrado * (Periodocki.Dias - (nNoFaltistas + nFaltistas)) * (imssCV / 100)
            If mTRABAJADOR.SueldoIntegrado >= mSMGDFCFT Then
                imssGMP = mSMGDF * mIVST * (Periodocki.Dias - (nNoFaltistas + nFaltistas)) * (imssGMP / 100)
                ' This term uses DNOM plus DPEND days rather than period days.
                imssGMSSP = mSMGDF * mIVST * (Conceptos.Item("DNOM").Total + Conceptos.Item("DPEND").Total) * (imssE / 100)

            Else
                imssGMP = mTRABAJADOR.SueldoIntegrado * (Periodocki.Dias - (nNoFaltistas + nFaltistas)) * (imssGMP / 100)
                imssGMSSP = mTRABAJADOR.SueldoIntegrado * (Conceptos.Item("DNOM").Total + Conceptos.Item("DPEND").Total) * (imssE / 100)
            End If

            Conceptos.Item("PROIV").Total = imssAP_NIF
            Conceptos.Item("PROCV").Total = imssGMP
            ' PIMSP sums eight terms, and PROIV and PROCV are two of them.
            Conceptos.Item("PIMSP").Total = imssSMGDFCFT + imssIV + imssED + imssRV + imssRT + imssAP_NIF + imssCV + imssGMP
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INFONAVIT provision: 5% of SueldoIntegrado over period days minus DAUS, rounded to Integer.
    ''' Example: 400 × (15 − 2) × 0.05 = 260.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nNoFaltistas As Integer
            Dim TrabajadorCki As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            nNoFaltistas = Conceptos.Item("DAUS").Total
            Conceptos.Item("PINFP").Total = TrabajadorCki.SueldoIntegrado * (mPERIODO.Dias - nNoFaltistas) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Completed years of service, then 1 is added. A hire on 31 Dec with a period ending
            ' 1 Jan gives 1.
            Dim Antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Both filter values are compared as quoted strings: the trimmed worker type and the
            ' seniority year.
            Dim Colection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dDIAS As Integer
            Dim dOM As Double
            Dim mdtFactores() As DataRow
            mdtFactores = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
            ' With no factor row, dOM stays 0, so the provision is written as 0 rather than left
            ' unchanged.
            If mdtFactores.Length > 0 Then
                dDIAS = mdtFactores(0)("dias_aguinaldo")
                ' Yearly bonus days ÷ 365 × (DNOM + DPEND) × SueldoDiario. The / gives floating
                ' division. Example: 15 days, 15 nominal days and 200 daily wage gives about
                ' 123.29.
                dOM = dDIAS / 365 * (Colection.Item("DNOM").Total + Colection.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            Colection.Item("PROAG").Total = dOM
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, with seniority counted the same
    ''' way, but the result goes to AGUI.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dDIAS As Integer
            Dim dOM As Double
            Dim mdtFactores() As DataRow
            mdtFactores = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = " & "'" & mTRABAJADOR.TipoTrabajador.Trim & "' AND " & _
                                                    "antiguedad = " & "'" & Antig & "'")

            If mdtFactores.Length > 0 Then
                dDIAS = mdtFactores(0)("dias_aguinaldo")
                dOM = dDIAS / 365 * (Conceptos.Item("DNOM").Total + Conceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' If no factor row matches, AGUI is set to 0.
            Conceptos.Item("AGUI").Total = dOM
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision: dias_vacaciones for the worker type and seniority year, ÷ 365 × (DNOM +
    ''' DPEND) × SueldoDiario. Example: 12 days, 7 nominal days and 300 wage gives about 69.04.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dVacasisAntig As Integer
            Dim dOM As Double
            Dim mdtFactores() As DataRow

            mdtFactores = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND " & _
                                                    "antiguedad = '" & Antig & "'")

            If mdtFactores.Length > 0 Then
                dVacasisAntig = mdtFactores(0)("dias_vacaciones")
                dOM = dVacasisAntig / 365 * (Conceptos.Item("DNOM").Total + Conceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' Written even when no factor row matched, so PVAC becomes 0 in that case.
            Conceptos.Item("PVAC").Total = dOM

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

End Class
