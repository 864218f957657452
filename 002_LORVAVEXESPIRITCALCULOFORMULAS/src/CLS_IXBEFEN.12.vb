' Computes one worker's day counts for a pay period and writes them into a shared concept
' collection keyed by short codes. Covered are vacation, payroll and worked days, the seventh-day
' share, absences, special permits, and the sum of social-welfare perceptions into concept 49.
' Several methods build a date window from gPARAMS02 settings and move its start to the worker's
' last movement date when that date falls inside it. They then count rows in global DataTables
' filtered by worker key, date and absence type. The methods read totals that other methods write
' (DNOM reads DVAC.Cap1, SEPD and DVIG; DVIG reads DVAC, DIASC, DIASX and DPXP; SEPD reads DNOM,
' DVIG and DAUS, then rescales absence totals), so the results depend on the order in which the
' caller runs them. Each method catches its own exception and shows it in a message box without
' rethrowing, so any totals written before the failure remain.
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's 'X' rest-day rows in gdtDESCANSOSANTI inside the period window and
    ''' stores the count as DIASX.Total. A captured value takes precedence over the count. The
    ''' function has no return type and sets no return value, so it returns Nothing.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCs As CLS_COLLECTION_CONCEPTOS, t As CLS_TRABAJADORc
            t = mTRABAJADOR : mCs = mCONCEPTOS
            Dim mPER As CLS_PERIODO : mPER = mPERIODO
            Dim IFechaInicialc As Date, mFechaFinalc As Date, sfiltro As String, drv() As DataRow, x As Integer

            x = 0
            With mCs
                ' A manually captured DIASX wins: its Cap1 becomes the total and nothing is
                ' counted.
                If .Item("DIASX").Capturado Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                    Exit Function
                End If
                ' The count runs only when PagoVigencia is exactly "NO". Any other value,
                ' including "SI" or blank, leaves DIASX.Total as it was before the call.
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                ' This method picks its window with TipoCorteAusentismo, while the vacation and
                ' payroll-day methods below use TipoCorteVacaciones. The two settings can
                ' therefore give different windows within one run.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    IFechaInicialc = mPER.FechaCorteInicial : mFechaFinalc = mPER.FechaCorteFinal
                Else
                    IFechaInicialc = mPER.FechaInicial : mFechaFinalc = mPER.FechaFinal
                End If

                ' A last movement inside the window shortens it. For example, window 01/03 to
                ' 15/03 with FechaUltimoMov 10/03 counts only 10/03 to 15/03. A movement date
                ' before or after the window leaves it unchanged.
                If (t.FechaUltimoMov >= IFechaInicialc) And (t.FechaUltimoMov <= mFechaFinalc) Then
                    IFechaInicialc = t.FechaUltimoMov
                End If

                ' The trimmed worker key sits inside single quotes, and both dates are written as
                ' dd/MM/yyyy text.
                sfiltro = "(CLAVE_TRABAJADOR = '" & t.Clave.Trim & "') and (fecha >= '" & Format(IFechaInicialc, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaFinalc, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='X')"
                drv = gdtDESCANSOSANTI.Select(sfiltro)
                x = drv.Length

                ' Each matching row counts as one day, so two rows on the same date count as two;
                ' with no rows the total is 0.
                .Item("DIASX").Total = x
            End With

        Catch ex As Exception
            ' On error the message names this method, and DIASX.Total keeps whatever it held.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Stores current-period vacation rows as Cap1 and all advance vacation rows as Cap2, with
    ''' their sum as the total. For example, 3 rows in the window and 2 advance rows give Cap1 3,
    ''' Cap2 2 and Total 5. No Capturado check is made here, so a captured DVAC is overwritten.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCs As CLS_COLLECTION_CONCEPTOS, t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            mCs = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim vacac_act As Integer = 0, vacac_ant As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then ''*** Quincenas de corte
                mFechaInicial = mPER.FechaCorteInicial : mFechaFinal = mPER.FechaCorteFinal
            Else '' *** Computo de los dias no laborados en el periodo normal de pago (semana,quincena,mes)
                mFechaInicial = mPER.FechaInicial : mFechaFinal = mPER.FechaFinal
            End If

            ' Same window rule as the other methods: a last movement date inside the window
            ' becomes its start.
            If (t.FechaUltimoMov >= mFechaInicial) And (t.FechaUltimoMov <= mFechaFinal) Then
                mFechaInicial = t.FechaUltimoMov
            End If
            Dim sfiltro As String, drv() As DataRow

            ' Only 'V' rows in gdtVACACIONES whose fecha lies in the window count toward the
            ' current period.
            sfiltro = "(CLAVE_TRABAJADOR = '" & t.Clave.Trim & "') and (fecha >= '" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            drv = gdtVACACIONES.Select(sfiltro)
            vacac_act = drv.Length

            ' The advance table is filtered by worker and type only, with no date bound, so every
            ' advance vacation row of the worker counts.
            sfiltro = "(CLAVE_TRABAJADOR = '" & t.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
            drv = gdtVACACIONESANTI.Select(sfiltro)
            vacac_ant = drv.Length

            ' DNOM and DVIG both read DVAC.Cap1 as the current-period vacation days, so this
            ' method must run before them.
            mCs("DVAC").Cap1 = vacac_act
            mCs("DVAC").Cap2 = vacac_ant
            mCs.Item("DVAC").Total = vacac_act + vacac_ant
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out payroll days (DNOM). It first counts the 'V' rows of gdtVACACIONESPERANT in the
    ''' window as per_ant, then takes the captured, PagoVigencia "SI" or other path, and subtracts
    ''' per_ant at the end of the two non-captured paths.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim INCAPACI As Double = 0.0#
        Dim VACACIONES As Double = 0.0#
        Dim DIASTRABAJADOS As Double = 0.0#
        Dim mCs As CLS_COLLECTION_CONCEPTOS, t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO : mCs = mCONCEPTOS
            Dim mFechaInicial As Date, mFechaFinal As Date, mCon As CLS_CONCEPTO

            Dim per_ant As Integer = 0
            Dim sfiltro As String, drv() As DataRow

            If gPARAMS02.TipoCorteVacaciones = "A" Then ''*** Quincenas de corte
                mFechaInicial = mPER.FechaCorteInicial : mFechaFinal = mPER.FechaCorteFinal
            Else '' *** Computo de los dias no laborados en el periodo normal de pago (semana,quincena,mes)
                mFechaInicial = mPER.FechaInicial : mFechaFinal = mPER.FechaFinal
            End If

            If (t.FechaUltimoMov >= mFechaInicial) And (t.FechaUltimoMov <= mFechaFinal) Then
                mFechaInicial = t.FechaUltimoMov
            End If

            ' per_ant is the number of rows that match in gdtVACACIONESPERANT. It is deducted from
            ' DNOM after every other adjustment in either non-captured path.
            sfiltro = "(CLAVE_TRABAJADOR = '" & t.Clave.Trim & "') and (fecha >= '" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            drv = gdtVACACIONESPERANT.Select(sfiltro)
            per_ant = drv.Length

            With mCs
                ' A captured DNOM is copied to both DNOM and DVIG. The function exits before the
                ' final zero floor, so a captured value is never clamped.
                If .Item("DNOM").Capturado Then ''*** Modifico los dias totales porque fueron capturados
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                    Exit Function
                End If

                ' On this path INCAPACI and VACACIONES are still 0. For example, DiasTrabajados 7,
                ' DVAC.Cap1 2, SEPD 1 and per_ant 1 give 7-2=5, then 5+1=6, then 6-1=5.
                If gPARAMS02.PagoVigencia = "SI" Then
                    .Item("DNOM").Total = t.DiasTrabajados - mCs("DVAC").Cap1
                    DIASTRABAJADOS = .Item("DNOM").Total
                    .Item("DNOM").Total = DIASTRABAJADOS - (INCAPACI + VACACIONES) + mCs("SEPD").Total
                    mCon = .Item("DNOM")
                    mCon.Total = mCon.Total - per_ant

                Else
                    ' Weekly categories (first letter "S") with DVIG above 6 start from 6 days
                    ' plus the seventh-day share. Otherwise the start is the worker's
                    ' DiasTrabajados plus that share.
                    If (Mid(mPER.Categoria, 1, 1) = "S") And mCs("DVIG").Total > 6 Then
                        DIASTRABAJADOS = 6 + mCs("SEPD").Total
                    Else
                        DIASTRABAJADOS = t.DiasTrabajados + mCs("SEPD").Total
                    End If
                    ' The vacation deduction is the current-period vacation days plus DIASC.
                    VACACIONES = .Item("DVAC").Cap1 + .Item("DIASC").Total

                    INCAPACI = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    ' Example: weekly, DVIG 7, SEPD 1 gives a base of 7. With DVAC.Cap1 1 and
                    ' DIASC 0 this leaves 6, which the next line keeps within the weekly cap of 6.
                    .Item("DNOM").Total = DIASTRABAJADOS - VACACIONES
                    If (Mid(mPER.Categoria, 1, 1) = "S") And .Item("DNOM").Total > 6 Then .Item("DNOM").Total = 6
                    If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                    ' The absence totals are copied into their Cap1 fields so later steps can read
                    ' the unscaled day counts from Cap1.
                    .Item("DIASF").Cap1 = .Item("DIASF").Total
                    .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                    .Item("DIASM").Cap1 = .Item("DIASM").Total
                    .Item("DIAST").Cap1 = .Item("DIAST").Total
                    .Item("DIASO").Cap1 = .Item("DIASO").Total
                    .Item("DIASP").Cap1 = .Item("DIASP").Total
                    .Item("DIASR").Cap1 = .Item("DIASR").Total
                    .Item("DIASS").Cap1 = .Item("DIASS").Total

                    'OJO(SE AGREGO JULIO 2013, ESTO DE OBTENER LOS DIAS DE AUSENTISMO ENTRE SEMANA Y LOS DIAS DE SEPTIMO AGARRALOS EN "xxx")
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1 + .Item("DIASJ").Cap1 + .Item("DINCAP").Cap1
                    ' This sum leaves out DIASM and DIAST; the recomputation further down includes
                    ' them and replaces this total.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total + .Item("DINCAP").Total
                    'SI EL CLIENTE NO PAGA VIGENCIA
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO", a captured DVIG overrides DNOM. Otherwise DVIG
                        ' receives DNOM before per_ant is taken off, so DVIG does not include that
                        ' deduction.
                        If mCs("DVIG").Capturado Then
                            .Item("DNOM").Total = mCs("DVIG").Total
                        Else
                            mCs("DVIG").Total = .Item("DNOM").Total
                        End If
                    End If

                    ' Final DAUS total for this path, covering all nine absence concepts including
                    ' DIASM and DIAST.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                    mCon = .Item("DNOM")
                    ' Example: DNOM 6 with per_ant 2 leaves 4.
                    mCon.Total = mCon.Total - per_ant
                End If 'Pago vigencia

                ' Floors DNOM at 0 for both non-captured paths; the subtraction of per_ant can
                ' push it negative.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & t.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums into concept 49 every perception concept whose key appears in the comma-separated list
    ''' gPARAMS02.ConceptosPrevisionSocial, and mirrors that sum into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR : Dim mPER As CLS_PERIODO = mPERIODO : Dim mCs = mCONCEPTOS
            Dim lnn As Integer
            Dim mCncOp As String : Dim mCN As CLS_CONCEPTO : Dim SALARIOMINIMO_ As Double = 0, ImporteReal As Double = 0

            lnn = CInt(mCs.Item("DNOM").Total + mCs.Item("DPEND").Total)
            SALARIOMINIMO_ = GetSalarioMinimo_(t, mPER)
            ImporteReal = SALARIOMINIMO_ * lnn
            ImporteReal = Decimal.Truncate(ImporteReal)

            ' This loop walks mCONCEPTOS, the same collection as mCs, so 49 and EX49 are members
            ' of the collection being summed.
            For Each mCn In mCONCEPTOS
                mCncOp = mCn.Clave.Trim & ","
                ' The key and ConceptosPrevisionSocial, its blanks dropped, are wrapped in
                ' commas, so only a whole entry matches. Boolean True converts to -1,
                ' so the bitwise And keeps the InStr position only when TipoConcepto is "P".
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & mCncOp) And (mCn.TipoConcepto.Trim() = "P")) <> 0 Then
                    ' Example: a list of "01, 05" becomes ",01,05,", so key "05" matches and key
                    ' "0" does not. The 49 total is not reset here, so the sum adds to whatever
                    ' value 49 held before the call.
                    mCs("49").Total = mCs("49").Total + mCn.Total
                End If
            Next
            'Esto fue para las percepciones para el reporte
            mCs.Item("EX49").Total = mCs.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones. A zero captured
    ''' value, or a zero or negative DiasVacaciones, leaves the total untouched.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim t As CLS_TRABAJADORc : Dim mPER As CLS_PERIODO : Dim mCs As CLS_COLLECTION_CONCEPTOS
            Dim mDiasTrabajados As Integer = 0, expedientes_periodo As Integer = 0
            t = mTRABAJADOR : mPER = mPERIODO : mCs = mCONCEPTOS

            ' When DVAC is captured, the method exits even if Cap1 is 0, so the worker's own
            ' vacation days are not used.
            If mCs("DVAC").Capturado Then
                If mCs.Item("DVAC").Cap1 <> 0 Then
                    mCs.Item("DVAC").Total = mCs.Item("DVAC").Cap1
                End If
                Exit Function
            Else
                ' mDiasTrabajados holds t.DiasVacaciones here, despite its name.
                mDiasTrabajados = t.DiasVacaciones
                If mDiasTrabajados > 0 Then
                    mCs.Item("DVAC").Total = mDiasTrabajados
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes worked days (DVIG) from DiasTrabajados minus vacation-type days, applies the weekly
    ''' cap of 6, and handles absences when PagoVigencia is "NO". It then subtracts current-period
    ''' vacation rows and floors the result at 0. A captured DVIG skips all of this.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc = Nothing
        Try
            t = mTRABAJADOR : Dim mPER As CLS_PERIODO = mPERIODO : Dim mCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '*************************************************************************************
            '* JULIO 2013
            '*************************************************************************************
            Dim VACACIONES As Double = 0.0#
            Dim INCAPACI As Double = 0.0#

            Dim sfiltro As String, drv() As DataRow, ausentismos_periodo_act As Integer = 0

            Dim mFechaInicial As Date, mFechaFinal As Date
            If mCs("DVIG").Capturado Then
                mCs("DVIG").Total = mCs("DVIG").Cap1
            Else

                ' Vacation-type days add DVAC.Cap1 to the DIASC, DIASX and DPXP totals, so DIASX
                ' and DVAC must be computed before this method.
                VACACIONES = mCs("DVAC").Cap1 + mCs("DIASC").Total + mCs("DIASX").Total + mCs("DPXP").Total
                INCAPACI = _
                mCs("DIASF").Total + mCs("DINCAP").Total + mCs("DIASM").Total + mCs("DIAST").Total + mCs("DIASO").Total + mCs("DIASP").Total + mCs("DIASR").Total + mCs("DIASS").Total
                ' Example: DiasTrabajados 7 with one vacation-type day gives 6.
                mCs("DVIG").Total = t.DiasTrabajados - VACACIONES
                ' The weekly cap of 6 applies when the period key is not "6". For period "6" it
                ' applies only when DDESC is nonzero, so period "6" with DDESC 0 can stay above 6.
                If (Mid(mPER.Categoria.Trim(), 1, 1) = "S") And (mCs("DVIG").Total > 6) And (mPER.Clave.Trim() <> "6") Then
                    mCs("DVIG").Total = 6
                ElseIf ((Mid(mPER.Categoria.Trim(), 1, 1) = "S") And (mCs("DVIG").Total > 6) And (mPER.Clave.Trim() = "6") And (mCONCEPTOS("DDESC").Total <> 0)) Then
                    mCs("DVIG").Total = 6
                End If

                ''''''''''''''''  *********** Ojooooo Quincenal
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' On weekly periods other than "6", six or more absence days set DVIG to 6
                    ' instead of subtracting them. Biweekly "Q" periods do the same at 15 or more.
                    If (Mid(mPER.Categoria.Trim(), 1, 1) = "S") And (INCAPACI >= 6) And (mPER.Clave.Trim() <> "6") Then
                        mCs("DVIG").Total = 6
                    ElseIf ((Mid(mPER.Categoria.Trim(), 1, 1) = "S") And (mCs("DVIG").Total > 6) And (mPER.Clave.Trim() = "6") And (mCONCEPTOS("DDESC").Total <> 0)) Then
                        mCs("DVIG").Total = 6
                    ElseIf ((Mid(mPER.Categoria.Trim(), 1, 1) = "Q") And (INCAPACI >= 15)) Then
                        mCs("DVIG").Total = 15
                    Else
                        ' The fallback subtracts all absence days. For example, DVIG 6 with
                        ' INCAPACI 2 leaves 4.
                        mCs("DVIG").Total = mCs("DVIG").Total - INCAPACI 'PEDIDO POR EL CLIENTE
                    End If
                End If
                '*************************************************************************************

                '<***** SE AGREGO ESTO PARA CUANDO NO PAGMAN LA VIGENCIA(DESCONTAR LAS VACACIONES QUE SE PAGARAN EL SIGUIENTE PERIODO)

                Dim mFechaInicialc As Date, mFechaFinalc As Date
                Dim vacaciones_periodo_act As Integer = 0

                If gPARAMS02.TipoCorteVacaciones = "A" Then ''*** Quincenas de corte
                    mFechaInicialc = mPER.FechaCorteInicial : mFechaFinalc = mPER.FechaCorteFinal
                Else '' *** Computo de los dias no laborados en el periodo normal de pago (semana,quincena,mes)
                    mFechaInicialc = mPER.FechaInicial : mFechaFinalc = mPER.FechaFinal
                End If

                ' The window is built the same way as in c_DVAC, using TipoCorteVacaciones and the
                ' last movement date.
                If (t.FechaUltimoMov >= mFechaInicialc) And (t.FechaUltimoMov <= mFechaFinalc) Then
                    mFechaInicialc = t.FechaUltimoMov
                End If

                sfiltro = "(CLAVE_TRABAJADOR = '" & t.Clave.Trim & "') and (fecha >= '" & Format(mFechaInicialc, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaFinalc, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                drv = gdtVACACIONES.Select(sfiltro)
                vacaciones_periodo_act = drv.Length

                ' DVIG also loses the count of 'V' rows of gdtVACACIONES in the window. This
                ' happens on every non-captured path, including PagoVigencia "SI".
                mCs("DVIG").Total = mCs("DVIG").Total - vacaciones_periodo_act

                ' Floors DVIG at 0 after all subtractions.
                If mCs("DVIG").Total < 0 Then
                    mCs("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes the seventh-day share (SEPD) for weekly categories only; every other category ends
    ''' with SEPD.Total 0. With PagoVigencia "NO" and fewer than 7 absence days, it also scales each
    ''' absence total by SEPTIMO and writes a matching 02x concept.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim a As Integer = 0
        Dim TOTAL As Double
        Try
            With mTRABAJADOR

                Dim mCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO

                Dim diasdevig As Object
                Dim DIASTRAB As Integer

                ' 1.16666 is close to 7/6, so each day of absence carries its share of the rest
                ' day.
                Dim SEPTIMO As Double = 1.16666
                ' SEPD.Total is reset before anything else, so a call for a non-weekly category
                ' always ends with it at 0.
                mCs("SEPD").Total = 0
                If Mid(mPER.Categoria, 1, 1) = "S" Then
                    If gPARAMS02.PagoVigencia = "NO" Then
                        diasdevig = mCs("DNOM").Total / 6
                    Else
                        diasdevig = mCs("DVIG").Total / 6
                    End If
                    ' Cap1 keeps DNOM/6 and Total takes DVIG/6. For example, DVIG 6 gives 1, and
                    ' DVIG 4 gives about 0.667.
                    mCs("SEPD").Cap1 = mCs("DNOM").Total / 6
                    mCs("SEPD").Total = mCs("DVIG").Total / 6


                    'MODELO DE DESCUENTO DE SEPTIMOS CON MONTO DE 0
                    If gPARAMS02.PagoVigencia = "NO" And mCs("DAUS").Total < 7 Then '' ************ Permisos especiales 
                        ' Example: DIASF 2 gives 2 × 1.16666 = 2.33332 before the two-decimal
                        ' call. 02A then gets that value as Cap1 and its negative times
                        ' SueldoDiario as Total and Gravado, and DIASF is overwritten with the
                        ' scaled days. The same pattern maps DIASJ, DIASM, DIAST, DIASO, DIASP,
                        ' DIASR and DIASS to 02L, 02C, 02D, 02E, 02F, 02G and 02H. Because the
                        ' totals are overwritten, a second call would scale them again.
                        If mCs("DIASF").Total >= 1 Then
                            TOTAL = mCs("DIASF").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02A").Cap1 = TOTAL
                            mCs("02A").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02A").Exento = 0
                            mCs("02A").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASF").Total = TOTAL
                        End If

                        If mCs("DIASJ").Total >= 1 Then
                            TOTAL = mCs("DIASJ").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02L").Cap1 = TOTAL
                            mCs("02L").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02L").Exento = 0
                            mCs("02L").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASJ").Total = TOTAL
                        End If

                        If mCs("DIASM").Total >= 1 Then
                            TOTAL = mCs("DIASM").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02C").Cap1 = TOTAL
                            mCs("02C").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02C").Exento = 0
                            mCs("02C").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASM").Total = TOTAL
                        End If

                        If mCs("DIAST").Total >= 1 Then
                            TOTAL = mCs("DIAST").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02D").Cap1 = TOTAL
                            mCs("02D").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02D").Exento = 0
                            mCs("02D").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIAST").Total = TOTAL
                        End If

                        If mCs("DIASO").Total >= 1 Then
                            TOTAL = mCs("DIASO").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02E").Cap1 = TOTAL
                            mCs("02E").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02E").Exento = 0
                            mCs("02E").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASO").Total = TOTAL
                        End If

                        If mCs("DIASP").Total >= 1 Then
                            TOTAL = mCs("DIASP").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02F").Cap1 = TOTAL
                            mCs("02F").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02F").Exento = 0
                            mCs("02F").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASP").Total = TOTAL
                        End If

                        If mCs("DIASR").Total >= 1 Then
                            TOTAL = mCs("DIASR").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02G").Cap1 = TOTAL
                            mCs("02G").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02G").Exento = 0
                            mCs("02G").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASR").Total = TOTAL
                        End If

                        If mCs("DIASS").Total >= 1 Then
                            TOTAL = mCs("DIASS").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02H").Cap1 = TOTAL
                            mCs("02H").Total = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("02H").Exento = 0
                            mCs("02H").Gravado = TOTAL * mTRABAJADOR.SueldoDiario * (-1)
                            mCs("DIASS").Total = TOTAL ' PERMISOS/INASISTENCIAS AUTORIZADOS CON GOCE DE SUELDO
                        End If

                        'SEP99 DIASX eso ya se paga en el septimo dia
                        If mCs("DIASC").Total >= 1 Then
                            ' Unlike the other blocks, DIASC gives a positive amount in 02I.
                            TOTAL = mCs("DIASC").Total * SEPTIMO
                            TOTAL = CLS_TRABAJADORc.TruncaDecimalesDos(TOTAL, 2)
                            mCs("02I").Cap1 = TOTAL
                            mCs("02I").Total = TOTAL * mTRABAJADOR.SueldoDiario
                            mCs("02I").Exento = 0
                            mCs("02I").Gravado = TOTAL * mTRABAJADOR.SueldoDiario
                            mCs("DIASC").Total = TOTAL
                        End If

                        If mCs("DIASX").Total >= 1 Then
                        End If


                        ' DDESC is scaled the same way; values below 1 become 0.
                        mCs("DDESC").Total = IIf(mCs("DDESC").Total >= 1, mCs("DDESC").Total * SEPTIMO, 0)
                        ' DAUS is rebuilt from the scaled totals; DINCAP is added unscaled and
                        ' DIASC is left out.
                        mCs("DAUS").Total = _
                        mCs("DIASF").Total + mCs("DINCAP").Total + mCs("DIASM").Total + mCs("DIAST").Total + mCs("DIASO").Total + mCs("DIASP").Total + mCs("DIASR").Total + mCs("DIASS").Total + mCs("DIASJ").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS.Total from a captured or nonzero Cap1, or else from the worker's DiasAusentismo
    ''' plus DINCAP. DNOM and SEPD also rewrite DAUS.Total, so whichever runs last decides its
    ''' value.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' A nonzero Cap1 is used even when Capturado is false.
                If (mCs.Item("DAUS").Cap1 <> 0) Or mCs.Item("DAUS").Capturado Then
                    mCs.Item("DAUS").Total = mCs.Item("DAUS").Cap1
                Else
                    mCs.Item("DAUS").Total = .DiasAusentismo + mCs("DINCAP").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts the worker's 'PE' absence rows within the period's normal start and end dates and
    ''' stores the count as DPE.Total. Cut dates and the last movement date are not applied here.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim mCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                MessageBox.Show("FechaInicial : " & mPER.FechaInicial & "   FechaFinal : " & mPER.FechaFinal)
                Dim dt As DataTable = .GetAusentismos() ' HACE EL CORTE DEL MES A TOMAR 
                Dim drv() As DataRow, sfiltro As String, nn As Integer
                Dim num_reg As Integer = 0
                If dt IsNot Nothing Then
                    ' Dates use the #MM/dd/yyyy# literal form of DataTable expressions, unlike the
                    ' quoted dd/MM/yyyy text used in the other filters.
                    sfiltro = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    drv = dt.Select(sfiltro)

                    num_reg = drv.Length
                End If

                MessageBox.Show("FechaInicial : " & mPER.FechaInicial & "   FechaFinal : " & mPER.FechaFinal & "  total: " & num_reg)
                ' DPE is 0 when GetAusentismos returns Nothing or no row matches.
                mCs("DPE").Total = num_reg
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

        Return Nothing
    End Function
End Class
