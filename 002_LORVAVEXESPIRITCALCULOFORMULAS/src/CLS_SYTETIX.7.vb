' Payroll formula routines for one worker and one period. Each routine reads typed or computed
' values from the concept collection, the worker and the period, and writes a concept's Total and
' sometimes its Cap1, Cap2, Exento and Gravado. Day-count routines take typed values first;
' otherwise they count matching rows in the shared MOD_TABLAS data tables within a date window.
' Later routines read totals set by earlier ones, so DPXP must run before DVIG, and DNETO and 49
' need their source day concepts already filled. Any exception is shown in a message box and
' swallowed, so values written before the failure stay in place.
Imports LORVAVEX.ESPIRIT
Imports System.Data

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

#Region "DEDUCCIONES GENERALES"

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2, Cap3, without checking Capturado; if all three
    ''' are zero, Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_83D_TARJETA_SALUD(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("83D").Cap1 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap1
                ElseIf .Item("83D").Cap2 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap2
                ElseIf .Item("83D").Cap3 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap3
                End If
            End With
        Catch ex As Exception
            ' The error is reported and not rethrown, so the payroll run goes on with this concept
            ' unchanged.
            MessageBox.Show("d_83D_TARJETA_SALUD() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule as 83D: with Cap1 0, Cap2 150 and Cap3 80, Total becomes 150; with
    ''' all three zero, Total is left as it was.
    ''' </summary>
    Public Function d_83E_LLAMADA_TEL(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("83E").Cap1 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap1
                ElseIf .Item("83E").Cap2 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap2
                ElseIf .Item("83E").Cap3 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83E_LLAMADA_TEL() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounding to whole units applies only when the worker's payment type, trimmed and
    ''' upper-cased, is EFECTIVO; for any other type, TOTA, REDO and DEDU are left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim oTota, oRedo As Double
                    ' Math.Round with zero digits rounds midpoints to the even integer, so 1234.50
                    ' gives 1234 and 1235.50 gives 1236.
                    oTota = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the pre-rounding total minus the rounded one: 1234.56
                    ' gives 1235, so REDO is -0.44; 1234.40 gives 1234, so REDO is 0.40.
                    oRedo = .Item("TOTA").Total - oTota
                    oRedo = Math.Round(oRedo, 2)
                    .Item("REDO").Total = oRedo
                    .Item("TOTA").Total = oTota
                    ' REDO is added into DEDU after TOTA has already been overwritten, so a
                    ' negative difference lowers DEDU and a positive one raises it.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    'NO HAY REDONDEOS,
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function


#End Region
#Region "CALCULOS AUTOMATICOS"

    ''' <summary>
    ''' Only a typed value changes the total: when DAGU is captured its Total becomes Cap1;
    ''' otherwise Total is left as set elsewhere. Only the innermost With is used.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors DAGU for the DPTU concept: a captured Cap1 becomes the Total, and an uncaptured
    ''' concept is left unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits concept 49 into an exempt and a taxable part, capping the exempt share at a daily
    ''' base times the days counted from DVIG, DVAC, DPEND and DICG. Those four concepts, and each
    ''' concept in the ConceptosPrevisionSocial list, must already hold their totals.
    ''' </summary>
    Public Function c_49_PrevisionSocial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS
                        ' The Double totals are summed and then converted to Integer, so a
                        ' fractional sum is rounded to a whole day count.
                        Dim oDias As Integer = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total)

                        Dim oUMA_Salario As Double
                        ' When concept 49 has AplicaUma equal to SI, the base is
                        ' gPARAMS02.UMA_Diario; otherwise it is gPARAMS02.SalarioMinimoDf.
                        oUMA_Salario = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim oDEF As Double
                        oDEF = oUMA_Salario * oDias
                        ' The cap drops its fraction: a base of 103.74 times 15 days is 1556.1,
                        ' which truncates to 1556.
                        oDEF = Decimal.Truncate(oDEF)

                        Dim oD As Object
                        ' Each listed concept's total is added onto 49's existing Total, which is
                        ' not cleared first, so running this twice on the same collection counts
                        ' the amounts again.
                        For Each oD In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(oD).Total   'SUMO PREVISION SOCIAL
                        Next

                        Dim oExento As Double
                        ' The exempt part is the smaller of the sum and the cap: with a sum of
                        ' 1800 and a cap of 1556, EX49 is 1556 and 244 is taxable; with a sum of
                        ' 1200, all 1200 is exempt.
                        oExento = IIf(.Item("49").Total <= oDEF, .Item("49").Total, oDEF)

                        .Item("EX49").Total = oExento
                        .Item("EXEN").Total += .Item("EX49").Total
                        ' EXEN and PGR1 are accumulated rather than assigned, so they collect the
                        ' exempt and taxable parts on top of amounts other routines have added.
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                        .Item("49").Exento = oExento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento


                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PrevisionSocial : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured DVAC takes the first nonzero of Cap1 to Cap3, or 0 if all are zero. Otherwise it
    ''' takes the worker's vacation days.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS.Item("DVAC")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A negative DiasVacaciones on the worker is stored as 0.
                    .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days as the number of PP rows for the worker in gdtAUSENTISMOSc
    ''' within a date window. The count is written to both Cap1 and Total. c_DVIG_DiasTrabajados
    ''' later subtracts this total.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim oS As String
                    Dim oFila() As DataRow
                    Dim oDias As Integer = 0

                    If .Item("DPXP").Capturado = True Then
                        'la captura tiene prioridad sobre el calculo del registro de faltas

                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else

                        Dim oFechaIni, oFechaFin As Date
                        With mPERIODO
                            ' When gPARAMS02.TipoCorteAusentismo is A, the window is the period's
                            ' cut dates; for any other value it is the period's start and end
                            ' dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                'si el tipo de corte es desde el anterior pago
                                'se toman los dias que se habian considerado por mitad de la quincena
                                oFechaIni = .FechaCorteInicial
                                oFechaFin = .FechaCorteFinal
                            Else
                                oFechaIni = .FechaInicial
                                oFechaFin = .FechaFinal
                            End If
                        End With
                        ' If the worker's last movement falls inside the chosen window, the window
                        ' starts at that date instead, so days before the movement are not
                        ' counted.
                        If mTRABAJADOR.FechaUltimoMov >= oFechaIni And mTRABAJADOR.FechaUltimoMov <= oFechaFin Then
                            oFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter builds date literals in dd/MM/yyyy form and matches the
                        ' trimmed worker key against cve146.
                        oS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(oFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(oFechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        oFila = MOD_TABLAS.gdtAUSENTISMOSc.Select(oS)

                        ' Each matching row counts as one day, so two rows on the same date count
                        ' as two days.
                        oDias = oFila.Length
                        .Item("DPXP").Cap1 = oDias
                        .Item("DPXP").Total = oDias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days come only from a captured Cap1; an uncaptured DPEND keeps its existing Total,
    ''' which DNETO and concept 49 then read.
    ''' </summary>
    Public Function c_DPEND_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oC As CLS_CONCEPTO
            oC = mCONCEPTOS.Item("DPEND")
            If oC.Capturado Then oC.Total = oC.Cap1
        Catch ex As Exception
            MessageBox.Show("c_DPEND_DiasPendientes : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVIG takes Cap1 and the routine exits at once. Otherwise the routine starts from
    ''' the worker's worked days and subtracts vacation days, permit days and the DPXP total, so
    ''' DPXP must be computed first.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oC As CLS_CONCEPTO
            oC = mCONCEPTOS("DVIG")

            If oC.Capturado Then
                oC.Total = oC.Cap1
                Exit Function
            End If
            Dim oDTra As Double
            Dim oVac, oPerC As Integer


            With mTRABAJADOR

                ' Worked days are used as the base unless both worked days and incapacity days are
                ' zero; in that case the base is 0.
                If .DiasTrabajados = 0 And .DiasIncapacidad = 0 Then
                    oDTra = 0
                Else
                    oDTra = .DiasTrabajados
                End If

                ' Example: 15 worked days, 2 vacation, 1 permit and 1 DPXP day give 11; 3 worked
                ' days against 2 vacation and 2 permit days give -1.
                oVac = .DiasVacaciones
                oPerC = .DiasPermiso
                'en la definicion anterior, estaba restando
                'primero los dias  de vacaciones y permisos en quincena del periodo
                'y luego se restaban los vacaciones y permisos pendientes,
                'por lo que se duplicaba el efecto de esos dias
                mCONCEPTOS("DVIG").Total = oDTra - oVac - oPerC - mCONCEPTOS("DPXP").Total

                ' Any negative result is clamped to 0, so the -1 case stores 0.
                oC.Total = IIf(oC.Total > 0, oC.Total, 0)
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' An alternative to c_DVIG_DiasTrabajados with the same captured-Cap1 shortcut. Otherwise it
    ''' stores the worker's worked days as they are, with no subtractions and no clamp to zero.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oC As CLS_CONCEPTO
            oC = mCONCEPTOS("DVIG")

            If oC.Capturado Then
                oC.Total = oC.Cap1
                Exit Function
            End If

            Dim oDTra As Double
            oDTra = mTRABAJADOR.DiasTrabajados

            oC.Total = oDTra


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Absence days are the count of F or R rows for the worker in gdtFALTAS. The count runs from
    ''' the last-movement date, or from the period's cut start, through the period's cut end. There
    ''' is no captured override.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasAusentismo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim oS As String
                    Dim oFila() As DataRow
                    Dim oDias As Integer = 0

                    Dim oFechaIni As Date
                    ' The last-movement date replaces the cut start only when it falls between the
                    ' period's start and end dates, not the cut dates.
                    If (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                        oFechaIni = mTRABAJADOR.FechaUltimoMov
                    Else
                        oFechaIni = mPERIODO.FechaCorteInicial
                    End If

                    oS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                         "(fha194>='" & Format(oFechaIni, "dd/MM/yyyy") & "' and " &
                         "fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                         "(tipo in ('F','R'))"

                    oFila = MOD_TABLAS.gdtFALTAS.Select(oS)

                    oDias = oFila.Length
                    ' A worker with zero worked days gets 0 absence days no matter how many rows
                    ' matched.
                    If mTRABAJADOR.DiasTrabajados = 0 Then
                        .Item("DAUS").Total = 0
                    Else
                        .Item("DAUS").Total = oDias
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DIPE takes the first nonzero of Cap1 to Cap3, or 0 if all are zero. Otherwise it
    ''' counts the worker's P or O rows in gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DIPE_DiasPermisoSinGoce(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim oC As CLS_CONCEPTO
                    Dim oS As String
                    Dim oFila() As DataRow
                    Dim oDias As Integer = 0

                    oC = mCONCEPTOS("DIPE")
                    If oC.Capturado Then
                        If oC.Cap1 <> 0 Then
                            oC.Total = oC.Cap1
                        ElseIf oC.Cap2 <> 0 Then
                            oC.Total = oC.Cap2
                        ElseIf oC.Cap3 <> 0 Then
                            oC.Total = oC.Cap3
                        Else
                            oC.Total = 0
                        End If


                    Else

                        Dim oFechaIni As Date
                        If (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                            oFechaIni = mTRABAJADOR.FechaUltimoMov
                        Else
                            oFechaIni = mPERIODO.FechaCorteInicial
                        End If
                        ' The window follows the same rule as DAUS: it starts at the last movement
                        ' if that date is inside the period, otherwise at the cut start, and it
                        ' ends at the cut end.
                        oS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(oFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo in ('P','O'))"
                        oFila = MOD_TABLAS.gdtFALTAS.Select(oS)

                        oDias = oFila.Length
                        .Item("DIPE").Total = oDias
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid-permit days are always counted from gdtAUSENTISMOSc rows of tipo C, with no captured
    ''' override, over the same window that DAUS and DIPE use.
    ''' </summary>
    Public Overridable Function c_DICG_DiasPermisoConGoce(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim oS As String
                    Dim oFila() As DataRow
                    Dim oDias As Integer = 0

                    Dim oFechaIni As Date
                    If (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                        oFechaIni = mTRABAJADOR.FechaUltimoMov
                    Else
                        oFechaIni = mPERIODO.FechaCorteInicial
                    End If

                    oS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(oFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' Unlike DAUS and DIPE, this count reads the absences table rather than
                    ' gdtFALTAS, and it is not zeroed when worked days are zero.
                    oFila = MOD_TABLAS.gdtAUSENTISMOSc.Select(oS)

                    oDias = oFila.Length
                    .Item("DICG").Total = oDias

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & ex.Message)
        End Try
    End Function


    'INCAPACIDADES

    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' Captured values take the first nonzero of Cap1 to Cap3, or 0 if all are zero;
            ' otherwise the worker's DiasDescanso is used with no clamp.
            With mCONCEPTOS.Item("DDESC")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mTRABAJADOR.DiasDescanso
                End If

                ' Exento and Gravado are reset to 0 so the day count never feeds exempt or taxable
                ' amounts.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINC_DiasIncapacidadGeneral(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oP As CLS_PERIODO
            Dim oT As CLS_TRABAJADORc
            Dim oS As String
            Dim oFila() As DataRow
            Dim oDias As Integer = 0

            oP = mPERIODO
            oT = mTRABAJADOR
            Dim oC As CLS_CONCEPTO
            ' The concept key here is DINCAP, the same key DNETO subtracts.
            oC = mCONCEPTOS.Item("DINCAP")

            If oC.Capturado = True Then
                If oC.Cap1 <> 0 Then
                    oC.Total = oC.Cap1
                ElseIf oC.Cap2 <> 0 Then
                    oC.Total = oC.Cap2
                ElseIf oC.Cap3 <> 0 Then
                    oC.Total = oC.Cap3
                Else
                    oC.Total = 0
                End If
            Else
                'SI NO HUBO CAPTURA SE CALCULAN LOS DIAS DE INCAPACIDAD CON EL PERIODO

                oS = "(CLAVE_TRABAJADOR = '" & oT.Clave &
                     "') and (fecha>='" & Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") &
                     "' and fecha<='" & Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "') and (tipo = 'I') and (clasificacion = 'E')"

                ' The key is matched against CLAVE_TRABAJADOR without trimming, unlike the cve146
                ' filters used for faltas and ausentismos. When Select returns Nothing, the count
                ' stays 0.
                oFila = MOD_TABLAS.gdtINCAPACIDADES.Select(oS)
                If oFila IsNot Nothing Then oDias = oFila.Length
                oC.Total = oDias
            End If

            oC.Exento = 0
            oC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oC As CLS_CONCEPTO
            Dim oP As CLS_PERIODO
            Dim oT As CLS_TRABAJADORc
            Dim oS As String
            Dim oDias As Integer
            Dim oFila() As DataRow

            oP = mPERIODO
            oT = mTRABAJADOR
            ' DNETO subtracts this DIASM total from DVIG.
            oC = mCONCEPTOS("DIASM")
            If oC.Capturado = True Then
                If oC.Cap1 <> 0 Then
                    oC.Total = oC.Cap1
                ElseIf oC.Cap2 <> 0 Then
                    oC.Total = oC.Cap2
                ElseIf oC.Cap3 <> 0 Then
                    oC.Total = oC.Cap3
                Else
                    oC.Total = 0
                End If
            Else
                'SI NO HUBO CAPTURA SE CALCULAN LOS DIAS DE INCAPACIDAD CON EL PERIODO


                oS = "(CLAVE_TRABAJADOR = '" & oT.Clave &
                     "') and (fecha>='" & Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") &
                     "' and fecha<='" & Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "') and (tipo = 'I') and (clasificacion = 'M')"
                oFila = MOD_TABLAS.gdtINCAPACIDADES.Select(oS)
                If oFila IsNot Nothing Then oDias = oFila.Length
                oC.Total = oDias
            End If
            oC.Exento = 0
            oC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The result is stored in DIAST. A captured value takes the first nonzero of Cap1 to Cap3;
    ''' otherwise matching rows in gdtINCAPACIDADES are counted, and Exento and Gravado are then
    ''' zeroed.
    ''' </summary>
    Public Overridable Function c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oC As CLS_CONCEPTO
            ' DNETO reads this DIAST total together with DINCAP and DIASM.
            oC = mCONCEPTOS("DIAST")
            Dim oDias As Integer
            If oC.Capturado = True Then
                If oC.Cap1 <> 0 Then
                    oC.Total = oC.Cap1
                ElseIf oC.Cap2 <> 0 Then
                    oC.Total = oC.Cap2
                ElseIf oC.Cap3 <> 0 Then
                    oC.Total = oC.Cap3
                Else
                    oC.Total = 0
                End If

            Else
                Dim [oF] As DataRow()
                ' Every row classified T for the worker within the incapacity window counts,
                ' with no type filter, unlike the E and M queries.
                [oF] = MOD_TABLAS.gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'" &
                     " and (fecha>='" & Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") &
                     "' and fecha<='" & Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "')")
                If [oF] IsNot Nothing Then oDias = [oF].Length
                oC.Total = oDias
            End If

            oC.Exento = 0
            oC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DIASS uses only Cap1, and Cap2 and Cap3 are ignored. Otherwise it counts the
    ''' worker's S rows in gdtFALTAS strictly between the period's cut dates, with no adjustment for
    ''' the last movement.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspensionoCastigo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oC As CLS_CONCEPTO
            Dim oDias As Integer
            Dim oS As String
            Dim oFila() As DataRow

            With mTRABAJADOR
                With mPERIODO
                    'si si estan capturados el primero valen y es el que se usa
                    oC = mCONCEPTOS("DIASS")

                    If oC.Capturado Then
                        oC.Total = oC.Cap1
                    Else
                        oS = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                        oS &= " and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        oS &= " and (tipo IN ('S'))"

                        oFila = MOD_TABLAS.gdtFALTAS.Select(oS)

                        ' If Select returns Nothing, Total is left as it was rather than set to 0.
                        If oFila IsNot Nothing Then
                            oDias = oFila.Length
                            oC.Total = oDias
                        End If
                    End If

                    oC.Exento = 0
                    oC.Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspensionoCastigo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net days combine the day concepts computed above, so DVIG, DAUS, DIPE, DINCAP, DIASM, DIAST,
    ''' DPEND, DICG and DVAC must already be set. Typed values take the first nonzero of Cap1 to
    ''' Cap3.
    ''' </summary>
    Public Function c_DNETO_DiasNetos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("DNETO")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 holds worked days minus absences, unpaid permits and the three
                    ' incapacity kinds: DVIG 11, DAUS 1, DIPE 0 and incapacities of 2, 0 and 0
                    ' give 8.
                    mCONCEPTOS("DNETO").Cap1 = mCONCEPTOS("DVIG").Total - (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    mCONCEPTOS("DNETO").Cap2 = mCONCEPTOS("DPEND").Total
                    ' Total adds pending days, paid-permit days and vacation days back to Cap1:
                    ' with Cap1 8, DPEND 1, DICG 1 and DVAC 2, the total is 12. DVIG subtracted
                    ' the vacation days, so they are counted once here.
                    mCONCEPTOS("DNETO").Total = mCONCEPTOS("DNETO").Cap1 + mCONCEPTOS("DNETO").Cap2 + mCONCEPTOS("DICG").Total + mCONCEPTOS("DVAC").Total
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DNETO_DiasNetos : " & ex.Message)
        End Try
    End Function

#End Region


End Class
