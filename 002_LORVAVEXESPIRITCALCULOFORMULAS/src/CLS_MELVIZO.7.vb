' Holds per-worker calculation steps of CLS_MELVIZO; each method reads the worker, the period and
' a collection of entries keyed by code, and writes results into those entries' Total, and
' sometimes Cap1, Exento or Gravado. Several steps copy a captured value, some count day rows in
' the global DataTables gdtAUSENTISMOSc and gdtFALTAS, and others apply rates from gPARAMS02,
' dbPORCIMSS and gdtREgPATRONALES. The steps share the collection, so order matters: DVAC and DPXP
' before DVIG, DVIG before DINCAP and 49, DAUS and DINCAP before PIMSP and PINFP, and TOTA or CHEQ
' before AJUS and REDO. Any exception is shown in a message box and swallowed, leaving the entries
' partly updated, and no method returns a value.
Imports Evrera.CLS_CLASES.CLS_DB
Imports Evrera.CLS_CLASES

Partial Public Class CLS_MELVIZO : Implements I_FORMULARIO
#Region "PRUEBAS"
    ''' <summary>
    ''' Acts only when entry "66" is marked Capturado; then Total becomes Cap1, written as an
    ''' explicit 0 when Cap1 is 0. When it is not captured, Total is left as it was. The saldos and
    ''' anuales arguments are not read here.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("66").Capturado Then
                If mCONCEPTOS("66").Cap1 <> 0 Then
                    mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                Else
                    mCONCEPTOS("66").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 wins. For example, Cap1=0, Cap2=150 and Cap3=80
    ''' gives Total=150. When all three are 0, Total keeps whatever it already held. A negative
    ''' capture counts as nonzero.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule as 66A, applied to entry "66B". Unlike d_66, the Capturado flag is
    ''' not checked, so a nonzero Cap value is used even when the entry is not marked captured.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule, applied to entry "66C".
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule, applied to entry "67". The saldos argument is not read.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule, applied to entry "68".
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule, applied to entry "69".
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the worker's AJUSTE_anterior to the net amount, keeps only the whole part as the net,
    ''' and books the fraction in AJUS and DEDU. The net is TOTA when TipoPago, trimmed and
    ''' upper-cased, equals "EFECTIVO", and CHEQ otherwise. For example, TOTA=1234.67 and
    ''' AJUSTE_anterior=0.20 give a sum of 1234.87, so TOTA=1234, AJUS=0.87 and DEDU rises by 0.87.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DblTEF As Integer
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero, so a negative sum such as -10.5 becomes
                    ' -10 with AJUS=-0.5. CInt throws when the whole part is outside the Integer
                    ' range; the catch then reports it and nothing is changed.
                    DblTEF = CInt(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - DblTEF
                    .Item("TOTA").Total = DblTEF
                    ' DEDU is increased, not set, so it must already hold the other deductions
                    ' before this step runs.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    DblTEF = CInt(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - DblTEF
                    .Item("CHEQ").Total = DblTEF
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net (TOTA for "EFECTIVO", otherwise CHEQ) to whole units and books the difference
    ''' in REDO, which is also added to DEDU. Math.Round without a mode uses round-half-to-even:
    ''' 1234.37 gives 1234 with REDO=0.37, 1234.50 gives 1234 with REDO=0.50, and 1235.50 gives 1236
    ''' with REDO=-0.50.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DblREDO As Double
                Dim DblTEF As Double
                Dim DblCHEQUE As Double

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    DblTEF = Math.Round(.Item("TOTA").Total, 0)
                    DblREDO = .Item("TOTA").Total - DblTEF
                    ' Rounding the difference to 2 decimals removes floating-point residue left by
                    ' the subtraction of two Doubles.
                    DblREDO = Math.Round(DblREDO, 2)
                    .Item("REDO").Total = DblREDO
                    .Item("TOTA").Total = DblTEF
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    DblCHEQUE = Math.Round(.Item("CHEQ").Total, 0)
                    DblREDO = .Item("CHEQ").Total - DblCHEQUE
                    DblREDO = Math.Round(DblREDO, 2)
                    .Item("REDO").Total = DblREDO
                    .Item("CHEQ").Total = DblCHEQUE
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#Region "CALCULOS"
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DblTemp1 As Double
                        Dim LngTotalDias As Integer
                        Dim DblTope As Double
                        Dim DblSalarioMinimo As Double

                        ' The cap counts the days in DVIG, DVAC, DPEND and DPXP, so those entries
                        ' must already be computed. CInt rounds a fractional day sum to the
                        ' nearest integer, with halves going to even.
                        LngTotalDias = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total)
                        DblSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is the minimum wage from GetSalarioMinimo_ times those days,
                        ' truncated to whole units. For example, 100.5 × 7 days = 703.5, which
                        ' gives a cap of 703.
                        DblTope = DblSalarioMinimo * LngTotalDias
                        DblTope = CDbl(Decimal.Truncate(CDec(DblTope)))

                        ' Each concept listed in gPARAMS02.ConceptosPrevisionSocial has its
                        ' current Total added onto "49". The sum builds on whatever "49" already
                        ' holds, so the listed entries must be final and "49" must start from its
                        ' intended base. Running this step twice adds twice.
                        For Each concepto As Object In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(concepto).Total
                        Next
                        ' The exempt part is the smaller of the total and the cap. For example, a
                        ' total of 900 with a cap of 703 gives EX49=703 added to EXEN, and
                        ' Gravado=197 added to PGR1.
                        DblTemp1 = IIf(.Item("49").Total <= DblTope, .Item("49").Total, DblTope)
                        .Item("EX49").Total = DblTemp1
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                        .Item("49").Exento = DblTemp1
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 becomes Total; a captured 0 leaves Total untouched. Without a
    ''' capture, the worker's DiasVacaciones, rounded by CInt, is used only when it is positive.
    ''' DVIG later subtracts this value, so this step must run first.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LngDiasVacaciones As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            LngDiasVacaciones = CInt(mTRABAJADOR.DiasVacaciones)
                            If LngDiasVacaciones > 0 Then
                                .Item("DVAC").Total = LngDiasVacaciones
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture is copied even when it is 0. Otherwise, each 'PP' row in gdtAUSENTISMOSc for the
    ''' worker's key inside the date window counts as one day, and the count is written to both Cap1
    ''' and Total. The Capturado flag stays unchanged.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim LngDiasPermiso As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim DteFechaInicial As Date
                            Dim DteFechaFinal As Date
                            ' TipoCorteAusentismo "A" selects the period's cutoff dates; any other
                            ' value selects its regular start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                DteFechaInicial = .FechaCorteInicial
                                DteFechaFinal = .FechaCorteFinal
                            Else
                                DteFechaInicial = .FechaInicial
                                DteFechaFinal = .FechaFinal
                            End If
                            ' When the worker's last movement date falls inside the window,
                            ' counting starts from that date, so earlier rows are ignored.
                            If mTRABAJADOR.FechaUltimoMov >= DteFechaInicial And mTRABAJADOR.FechaUltimoMov <= DteFechaFinal Then
                                DteFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim Criterio As String
                            ' Dates are embedded as dd/MM/yyyy text in the Select filter, and the
                            ' worker key is trimmed before matching cve146.
                            Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(DteFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(DteFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Dim rws_Periodo() As DataRow = gdtAUSENTISMOSc.Select(Criterio)
                            LngDiasPermiso = rws_Periodo.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = LngDiasPermiso
                            mCONCEPTOS.Item("DPXP").Total = LngDiasPermiso
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 is used as the day count. Otherwise DiasTrabajados minus DVAC and
    ''' DPXP is used. For example, 15 − (3 + 2) = 10.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LngDiasTrabajados As Integer = 0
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
                        ' The clamp applies to both branches. For example, 2 − (3 + 0) = −1
                        ' becomes 0.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows in gdtFALTAS for the worker from the start date through the cutoff end. One
    ''' query counts types F, S and P, a second counts types O and R, and DAUS is their sum, with
    ''' one day per row.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Criterio As String
                        Dim Dias As Double
                        Dim LngDiasAusentismos As Integer = 0
                        Dim LngDiasOjetivos As Integer = 0
                        Dim DteFechaInicial As Date

                        ' The last-movement check uses the period's regular dates, but when it
                        ' fails the start falls back to the cutoff start. The end is always the
                        ' cutoff end.
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            DteFechaInicial = mTRABAJADOR.FechaUltimoMov
                        Else
                            DteFechaInicial = .FechaCorteInicial
                        End If
                        Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                        "and (fha194>='" & Format(DteFechaInicial, "dd/MM/yyyy") & _
                                                        "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') " & _
                                                        "and (tipo='F' or tipo='S' or tipo='P')"
                        Dim rws_Periodo() As DataRow = gdtFALTAS.Select(Criterio)
                        LngDiasAusentismos = rws_Periodo.Length
                        Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                        "and (fha194>='" & Format(DteFechaInicial, "dd/MM/yyyy") & _
                                                        "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') " & _
                                                        "and (tipo='O' or tipo='R')"

                        rws_Periodo = gdtFALTAS.Select(Criterio)
                        LngDiasOjetivos = rws_Periodo.Length

                        mCONCEPTOS.Item("DAUS").Total = LngDiasAusentismos + LngDiasOjetivos
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC unchanged, with no capture handling.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag makes Cap1 the DINCAP total and also subtracts it from
    ''' DVIG, so DVIG must already be computed. Running this twice subtracts twice, and this path
    ''' has no clamp at 0. Otherwise DINCAP takes the worker's DiasIncapacidad and DVIG is left
    ''' alone.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds PIMSP as a sum of eight amounts, each equal to a salary base times a day count times
    ''' a percentage rate divided by 100. It also stores two of those amounts separately in PROIV
    ''' and PROCV. Days are Dias − DINCAP for the first four amounts, and Dias − (DINCAP + DAUS) for
    ''' the rest.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DblCFP, DblCPP, DblRET, DblCVP, DblAPINF As Double
                    Dim CesantiaPatronalEdadAvanzada As Double
                    Dim PrestacionesSociales As Double
                    Dim DblCRPP As Double
                    Dim PrestacionesEnDinero As Double
                    Dim DblGT As Double
                    Dim Invalidez As Double
                    Dim DblDINCAP As Integer
                    Dim Guarderias As Double
                    Dim DblDAUS As Integer
                    Dim dtRp() As DataRow
                    Dim DblRT As Double
                    Dim DblGUARD As Double
                    Dim DblRGT As Double
                    Dim drw As DataRow
                    Dim DblIVST As Double
                    Dim DblSMG As Double
                    Dim DblLIMITE25 As Double
                    Dim DblLIMITE3 As Double
                    DblSMG = gPARAMS02.SalarioMinimoDf
                    ' The limits are 25 and 3 times SalarioMinimoDf from gPARAMS02. For example, a
                    ' base of 100 gives limits of 2500 and 300.
                    DblLIMITE25 = DblSMG * 25
                    DblLIMITE3 = DblSMG * 3

                    ' Only the newest rate row dated on or before the period start is used. If
                    ' there is none, every rate stays 0 and all provisions come out 0.
                    dtRp = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    If dtRp.Length > 0 Then
                        drw = dtRp(0)
                        ' Columns cfp, cpp, pdp, crpp, ivp, guard and ivst are converted without a
                        ' DBNull check, so a null in any of them throws and the catch skips all
                        ' provisions. Only retiro, cvp and APINF fall back to 0.
                        DblCFP = drw("cfp")
                        DblCPP = drw("cpp")
                        DblRET = drw("pdp")
                        DblCRPP = drw("crpp")
                        DblGT = drw("ivp")
                        DblGUARD = drw("guard")
                        DblIVST = drw("ivst")
                        CesantiaPatronalEdadAvanzada = IIf(Not IsDBNull(drw("retiro")), drw("retiro"), 0)
                        DblCVP = IIf(Not IsDBNull(drw("cvp")), drw("cvp"), 0)
                        DblAPINF = IIf(Not IsDBNull(drw("APINF")), drw("APINF"), 0)
                    End If

                    ' DAUS and DINCAP must already be computed. Their Totals are converted to
                    ' Integer here, so any fraction is rounded.
                    DblDAUS = .Item("DAUS").Total
                    DblDINCAP = .Item("DINCAP").Total
                    ' Only the first registry row matching the worker key supplies the work-risk
                    ' rate. With no match, that rate is 0 and DblRT comes out 0.
                    dtRp = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If dtRp.Length > 0 Then
                        drw = dtRp(0)
                        DblRGT = drw("RIESGO_TRABAJO")
                    Else
                        DblRGT = 0
                    End If

                    PrestacionesSociales = DblSMG * (mPERIODO.Dias - DblDINCAP) * (DblCFP / 100)
                    ' Only the salary above 3 times the base is charged. For example, base 100,
                    ' SueldoIntegrado 400, Dias 15, DINCAP 1 and cpp 1.1 give (400 − 300) × 14 ×
                    ' 0.011 = 15.4.
                    If mTRABAJADOR.SueldoIntegrado > DblLIMITE3 Then
                        PrestacionesEnDinero = (mTRABAJADOR.SueldoIntegrado - DblLIMITE3) * (mPERIODO.Dias - DblDINCAP) * (DblCPP / 100)
                    Else
                        PrestacionesEnDinero = 0
                    End If
                    Invalidez = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DblDINCAP)) * (DblRET / 100)
                    CesantiaPatronalEdadAvanzada = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DblDINCAP)) * (DblCRPP / 100)
                    DblRT = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DblDINCAP + DblDAUS))) * (DblRGT / 100)
                    ' At or above 25 times the base, the salary is replaced by the base times
                    ' ivst. For example, base 100 and ivst 25 give 2500. DblGT is reused here: it
                    ' held the ivp rate and now holds the amount.
                    If mTRABAJADOR.SueldoIntegrado >= DblLIMITE25 Then
                        DblGT = (DblSMG * DblIVST) * (mPERIODO.Dias - (DblDINCAP + DblDAUS)) * (DblGT / 100)
                    Else
                        DblGT = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DblDINCAP + DblDAUS))) * (DblGT / 100)
                    End If
                    Guarderias = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DblDINCAP + DblDAUS))) * (DblGUARD / 100)
                    ' The same 25-times switch applies to CVP.
                    If mTRABAJADOR.SueldoIntegrado >= DblLIMITE25 Then
                        DblCVP = (DblSMG * DblIVST) * (mPERIODO.Dias - (DblDINCAP + DblDAUS)) * (DblCVP / 100)
                        DblAPINF = (DblSMG * DblIVST) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (DblAPINF / 100)
                    Else
                        DblCVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DblDINCAP + DblDAUS))) * (DblCVP / 100)
                        DblAPINF = (mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * (DblAPINF / 100)
                    End If

                    .Item("PROIV").Total = DblGT
                    .Item("PROCV").Total = DblCVP
                    ' PIMSP is overwritten, not accumulated, so rerunning this step gives the same
                    ' result as long as its inputs are unchanged.
                    .Item("PIMSP").Total = PrestacionesSociales + PrestacionesEnDinero + Invalidez + CesantiaPatronalEdadAvanzada + DblRT + DblGT + Guarderias + DblCVP
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets PINFP to SueldoIntegrado × (Dias − DAUS) × 0.05. The fixed 5% does not come from
    ''' dbPORCIMSS, and DINCAP is not subtracted. For example, 400 × (15 − 2) × 0.05 = 260. DAUS
    ''' must be computed first; CInt rounds its Total.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim LngDiAus As Integer
                    LngDiAus = CInt(.Item("DAUS").Total)
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - LngDiAus) * 0.05 'Provision Infonavit
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
