' Computes payroll concept totals for one worker and period by reading and writing entries of a
' shared concept collection keyed by short string codes. Most entries take their Total from
' captured values (Cap1 to Cap3) or from worker fields. Day counts come from global absence
' tables, and the provisions come from rate and risk tables. The methods depend on each other's
' results, so callers must keep this order: DVAC and DPXP before DVIG, DVIG before DINCAP, and
' DAUS and DINCAP before the two provisions. AJUS and REDO run after TOTA or CHEQ is final. Each
' method catches its own exceptions and shows them in a message box, so any assignments made
' before the failure stay in place.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MODULO_CALCULOS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MODULO_CALCULOS.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Changes "66" only when it is flagged as captured, and then its Total becomes Cap1 (0 when
    ''' Cap1 is 0). When the entry is not captured, its existing Total is left as it was.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("66").Capturado = True Then
                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The first nonzero capture wins, checked in the order Cap1, Cap2, Cap3. For example, Cap1=0,
    ''' Cap2=150 and Cap3=80 give Total 150. If all three are zero, Total keeps whatever value it
    ''' already had and is not reset.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "66B" resolves the same way as "66A": the first nonzero of Cap1, Cap2, Cap3 becomes Total,
    ''' and all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "66C" uses the same first-nonzero precedence over Cap1, Cap2, Cap3, and all zeros leave its
    ''' Total untouched.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same first-nonzero capture precedence to "67".
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture precedence to "68".
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-nonzero capture precedence to "69".
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Carries the worker's previous adjustment into the net amount, keeps only the whole part as
    ''' net, and moves the fractional remainder into AJUS and into DEDU. For example, TOTA=1234.56
    ''' and AJUSTE_anterior=0.30 give a sum of 1234.86. TOTA becomes 1234, AJUS becomes 0.86 and
    ''' DEDU grows by 0.86. Truncation goes toward zero, so -5.3 keeps -5 and AJUS is -0.3.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ctotal As Integer
                ' The comparison ignores case and surrounding spaces. Cash pay adjusts TOTA and
                ' every other pay type adjusts CHEQ. A Nothing TipoPago throws, and the Catch
                ' reports it.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' ctotal is an Integer, so a net amount outside the Integer range raises an
                    ' overflow that ends up in the Catch.
                    ctotal = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - ctotal
                    .Item("TOTA").Total = ctotal
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ctotal = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - ctotal
                    .Item("CHEQ").Total = ctotal
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net amount to whole units and records the difference as REDO, which is added to
    ''' DEDU. Math.Round without a MidpointRounding argument rounds halves to even. So 1234.56
    ''' becomes 1235 with REDO -0.44, while 1234.50 becomes 1234 with REDO 0.50.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim redondeo As Double
                Dim total As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    total = Math.Round(.Item("TOTA").Total, 0)
                    redondeo = .Item("TOTA").Total - total
                    ' Rounding the difference to cents drops the floating-point noise that the
                    ' subtraction can leave, such as -0.4399999.
                    redondeo = Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("TOTA").Total = total
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                Else
                    total = Math.Round(.Item("CHEQ").Total, 0)
                    redondeo = .Item("CHEQ").Total - total
                    redondeo = Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("CHEQ").Total = total
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the concepts listed in the parameters into "49" and splits that total into an exempt
    ''' part, capped at a daily minimum times the worker's day count, and a taxed excess. For
    ''' example, SMDF 100 and 15 days give a cap of 1500. A "49" total of 1800 then gives EX49 and
    ''' Exento 1500, adds 1500 to EXEN, adds 300 to PGR1, and sets Gravado to 300.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' These four day concepts must already be computed. The sum is held as an
                        ' Integer, so fractional day totals are rounded here.
                        Dim dias_total As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                        'Para saber UMA equivalente a nueva ley federal del trabajo
                        Dim SMDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim UMA As Double = SMDF * dias_total
                        UMA = Decimal.Truncate(UMA)

                        'para sumar el total de percepciones de previsión social
                        For Each con In gPARAMS02.ConceptosPrevisionSocial.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                            .Item("49").Total += .Item(CStr(con).Trim).Total
                        Next

                        ' Takes the smaller of the accumulated total and the cap. A total equal to
                        ' the cap is fully exempt.
                        Dim v As Double = IIf(.Item("49").Total <= UMA, .Item("49").Total, UMA)
                        .Item("EX49").Total = v
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                        .Item("49").Exento = v
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry takes Cap1 only when Cap1 is nonzero. An uncaptured entry takes the
    ''' worker's DiasVacaciones only when that is positive. In every other case Total is left
    ''' unchanged. DVIG reads this result, so this method must run first.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            dias = mTRABAJADOR.DiasVacaciones
                            If dias > 0 Then
                                .Item("DVAC").Total = dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry uses Cap1 as is, even when it is zero. Otherwise it counts the worker's
    ''' 'PP' rows in the absence table within a date window, and writes that count to both Cap1 and
    ''' Total. Writing to Cap1 means a later reader sees the counted value.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim FechaInicioAusentismos As Date
            Dim FechaFinAusentismos As Date
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasPermisoPaternidad As Integer = 0
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim gAUSENTISMOS() As System.Data.DataRow
                            ' Parameter "A" selects the period's cut dates, and any other value
                            ' selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicioAusentismos = .FechaCorteInicial
                                FechaFinAusentismos = .FechaCorteFinal
                            Else
                                FechaInicioAusentismos = .FechaInicial
                                FechaFinAusentismos = .FechaFinal
                            End If
                            ' A last movement that falls inside the window moves the window's
                            ' start up to it, so rows before that date are not counted.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicioAusentismos And mTRABAJADOR.FechaUltimoMov <= FechaFinAusentismos Then
                                FechaInicioAusentismos = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim Busqueda As String
                            ' Dates are inserted as quoted dd/MM/yyyy text, and the worker key is
                            ' inserted as it is trimmed.
                            Busqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                            Format(FechaInicioAusentismos, "dd/MM/yyyy") & "' and fha194<='" & _
                            Format(FechaFinAusentismos, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            gAUSENTISMOS = gdtAUSENTISMOSc.Select(Busqueda)

                            DiasPermisoPaternidad = gAUSENTISMOS.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = DiasPermisoPaternidad
                            mCONCEPTOS.Item("DPXP").Total = DiasPermisoPaternidad
                        End If
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 only when Cap1 is nonzero. Otherwise the value is DiasTrabajados
    ''' minus vacation and paternity days, so DVAC and DPXP must already be set. For example, 15 −
    ''' (3 + 2) gives 10. Any negative result, such as 15 − (10 + 7) = -2, is clamped to 0,
    ''' including a negative captured value.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias As Integer = 0
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Capturado Then
                            If .Item("DVIG").Cap1 <> 0 Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If

                    End With
                End With
            End With

        Catch Ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows for the worker from a start date through the period's FechaCorteFinal.
    ''' Types F, S and P are counted in one query and types O and R in another, and the two counts
    ''' are added together. For example, two F rows and one R row give DAUS 3.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim FechaInicio As Date
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasConGoceSueldo As Integer = 0
                    Dim DiasSinGoceSueldo As Integer = 0
                    With mPERIODO
                        Dim gAUSENTISMOS() As System.Data.DataRow

                        ' The start becomes the last movement date when that date falls within
                        ' FechaInicial..FechaFinal. Otherwise the start is FechaCorteInicial,
                        ' while the end always comes from the cut dates.
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        Else
                            FechaInicio = .FechaCorteInicial
                        End If

                        Dim Busqueda As String
                        Busqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                        Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & _
                        Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
                        gAUSENTISMOS = gdtFALTAS.Select(Busqueda)

                        DiasConGoceSueldo = gAUSENTISMOS.Length


                        Busqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                        Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & _
                        Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
                        gAUSENTISMOS = gdtFALTAS.Select(Busqueda)

                        DiasSinGoceSueldo = gAUSENTISMOS.Length

                        mCONCEPTOS.Item("DAUS").Total = (DiasConGoceSueldo + DiasSinGoceSueldo)
                    End With
                End With
            End With

        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days with no capture override.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch Ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture (nonzero Cap1 or the captured flag) sets Total and also subtracts Cap1 from DVIG.
    ''' This means it must run after DVIG, and a second call would subtract again. Because DVIG's
    ''' clamp has already run, DVIG can end up negative here. Without a capture, the worker's
    ''' DiasIncapacidad is used and DVIG is not reduced.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1

                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from dated percentage rows, the worker's risk rate,
    ''' SueldoIntegrado and day counts. It stores IV in PROIV, CV in PROCV, and the sum of eight
    ''' terms in PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim porcentajes() As Data.DataRow
                    Dim cfp As Double
                    Dim cpp As Double, pdp As Double, crpp As Double, ivp As Double, apinf As Double, guard As Double, ivst As Double
                    Dim cvp As Double


                    Dim retiro As Double

                    ' The 3× and 25× thresholds use the minimum from gPARAMS02.SalarioMinimoDf.
                    ' This is a different source from the GetSalarioMinimo_ call used for concept
                    ' "49".
                    Dim salario_minimo, sbmd25, sbmd3 As Double
                    With gPARAMS02
                        salario_minimo = .SalarioMinimoDf
                    End With
                    '25
                    sbmd25 = salario_minimo * 25
                    '3
                    sbmd3 = salario_minimo * 3

                    ' Uses the newest rate row dated no later than the period's start. If there is
                    ' none, every rate stays 0 and only the work-risk term can be nonzero. cfp
                    ' through ivst must not be null, while retiro, cvp and APINF default to 0.
                    porcentajes = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If porcentajes.Length > 0 Then
                        With porcentajes(0)
                            cfp = .Item("cfp")
                            cpp = .Item("cpp")
                            pdp = .Item("pdp")
                            crpp = .Item("crpp")
                            ivp = .Item("ivp")
                            guard = .Item("guard")
                            ivst = .Item("ivst")
                            retiro = IIf(IsDBNull(.Item("retiro")) = False, .Item("retiro"), 0)
                            cvp = IIf(IsDBNull(.Item("cvp")) = False, .Item("cvp"), 0)
                            apinf = IIf(IsDBNull(.Item("APINF")) = False, .Item("APINF"), 0)
                        End With
                    End If


                    ' DAUS and DINCAP must already be computed. Both are converted to Integer
                    ' here.
                    Dim dias_ausentes, dias_incapacidad As Integer
                    dias_ausentes = .Item("DAUS").Total
                    dias_incapacidad = .Item("DINCAP").Total

                    Dim cf As Double
                    Dim cpat, ret, pd, crp, iv, riesgo, cv, iv2, CViv, gua, guard_Mon As Double

                    Dim porcentaje_riesgo_trabajo As Double
                    Dim drRiesgoTrabajo() As DataRow
                    ' Uses the first row found for the worker key. With no row, the risk rate is 0
                    ' and the Riesgo term is 0.
                    drRiesgoTrabajo = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If drRiesgoTrabajo.Length > 0 Then
                        With drRiesgoTrabajo(0)
                            porcentaje_riesgo_trabajo = .Item("RIESGO_TRABAJO")
                        End With
                    Else
                        porcentaje_riesgo_trabajo = 0
                    End If
                    'CUOTA FIJA
                    cf = salario_minimo * (mPERIODO.Dias - dias_incapacidad) * (cfp / 100)
                    ' Only the part of the integrated salary above 3 minimums is charged. For
                    ' example, minimum 100, SueldoIntegrado 400, 15 days and cpp 1.10 give (400 −
                    ' 300) × 15 × 0.011 = 16.5. A salary at or below 300 gives 0.
                    If mTRABAJADOR.SueldoIntegrado > sbmd3 Then
                        cpat = (mTRABAJADOR.SueldoIntegrado - sbmd3) * (mPERIODO.Dias - dias_incapacidad) * (cpp / 100)
                    Else
                        cpat = 0
                    End If
                    ' The fixed quota, surplus, PD and CRP terms subtract only incapacity days
                    ' from the period days.
                    PD = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - dias_incapacidad) * (pdp / 100)
                    CRP = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - dias_incapacidad) * (crpp / 100)
                    ' Riesgo, IV, daycare and CV subtract both incapacity and absence days. None
                    ' of these day counts is floored, so more excluded days than period days makes
                    ' these terms negative.
                    Riesgo = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (dias_incapacidad + dias_ausentes)) * (porcentaje_riesgo_trabajo / 100)
                    ' At or above 25 minimums, the base switches from the salary to salario_minimo
                    ' × ivst, which caps the contribution base.
                    If mTRABAJADOR.SueldoIntegrado >= sbmd25 Then
                        IV = (salario_minimo * ivst) * (mPERIODO.Dias - (dias_incapacidad + dias_ausentes)) * (ivp / 100)
                    Else
                        IV = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (dias_incapacidad + dias_ausentes)) * (ivp / 100)
                    End If
                    ' GUARDERIAS Y PRESTACIONES SOCIALES
                    guard_Mon = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + dias_ausentes)) * (guard / 100)
                    ' CV uses the same 25-minimum cap as IV, but with the cvp rate.
                    If mTRABAJADOR.SueldoIntegrado >= sbmd25 Then
                        CV = (salario_minimo * ivst) * (mPERIODO.Dias - (dias_incapacidad + dias_ausentes)) * (cvp / 100)
                        CVIV = (salario_minimo * ivst) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (apinf / 100)
                    Else
                        CV = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (dias_incapacidad + dias_ausentes)) * (cvp / 100)
                        CVIV = (mTRABAJADOR.SueldoIntegrado) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (apinf / 100)
                    End If
                    ' IV and CV are stored in their own entries and are also included in PIMSP.
                    .Item("PROIV").Total = IV
                    .Item("PROCV").Total = CV

                    ' PIMSP is the sum of cf, cpat, pd, crp, Riesgo, IV, guard_Mon and CV. With no
                    ' rate row, every term except Riesgo is 0.
                    .Item("PIMSP").Total = cf + cpat + pd + crp + Riesgo + IV + guard_Mon + CV
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets PINFP to 5% of the integrated salary times period days minus absence days, so DAUS must
    ''' already be computed. Incapacity days are not subtracted here. For example, 400 × (15 − 2) ×
    ''' 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dias_ausentes As Integer
                    dias_ausentes = .Item("DAUS").Total
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_ausentes)) * (5 / 100)
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & Ex.Message)
        End Try
    End Function

End Class
