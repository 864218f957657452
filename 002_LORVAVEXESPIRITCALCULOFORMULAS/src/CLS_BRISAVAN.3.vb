' Computes three payroll concept groups for one worker and period: an attendance premium (concept
' "41"), a savings fund contribution ("42") and two captured-only savings fund items ("42A",
' "42B"). Each method reads captured amounts and day counts from the shared concept collection and
' writes the concept's Total, Exento and Gravado. Some methods also add their result into running
' accumulators ("PGR1", "PERC", "EXEN"), so calling one twice on the same collection adds twice.
' The premium uses worker type, rows in gdtFALTAS and gdtINCAPACIDADES, and the last entry or
' re-entry date. Errors go to a message box and the method returns without rethrowing, which can
' leave totals partly updated.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out concept "41". A nonzero Cap1, Cap2 or Cap3 is used directly, checked in that
    ''' order. Cap1 also wins when Capturado is set, even if it is zero. Otherwise the amount is
    ''' computed from a worker-type percentage, absence counts and a possible 15-day proration, then
    ''' added to "PGR1" and "PERC" as fully taxable.
    ''' </summary>
    Public Overridable Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFALTAS As Integer = 0
        Dim mDOMINGOS As Integer
        Dim mINCAPACIDADES As Integer = 0
        Dim mDIASPERIODO As Integer = 0
        Try
            With mPERIODO
            End With
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                ' mSMD is used only by the SBA/SBD/SBE/SBG formulas. mSMDA, the parameter value,
                ' feeds the C-type and SA/SB formulas.
                Dim mSMD As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim mSMDA As Double = gPARAMS02.SalarioMinimoDf
                Dim mPORCIENTO As Double = Nothing
                Dim mBANDERA As Boolean = False
                ' When Capturado is true and Cap1 is zero, the total becomes zero and the formula
                ' below is skipped entirely.
                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                    .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                    .Item("41").Exento = 0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Exit Function
                End If

                If .Item("41").Cap2 <> 0 Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                    .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                    .Item("41").Exento = 0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Exit Function
                End If

                If .Item("41").Cap3 <> 0 Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                    .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                    .Item("41").Exento = 0#
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Exit Function
                End If

                ' Types not listed here keep mPORCIENTO at 0. C types do not use it; they take
                ' gPARAMS02.PremioAsistenciaCp instead.
                Select Case mTRABAJADOR.TipoTrabajador.Trim
                    Case "SA", "SAA", "SAB"
                        mPORCIENTO = 0.1

                    Case "SB", "SBB", "SBF"
                        mPORCIENTO = 0

                    Case "SBA", "SBG"
                        mPORCIENTO = 7.5

                    Case "SBD", "SBE"
                        mPORCIENTO = 15
                End Select

                Select Case mTRABAJADOR.TipoTrabajador.Trim
                    Case "SBA", "SBD", "SBE", "SBG"

                        ' Counts this worker's rows of type F or S between the cut-off dates. Any
                        ' such row later forces the premium to zero.
                        Dim mCADENA As String = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                        Dim DRS() As DataRow = Nothing
                        DRS = gdtFALTAS.Select(mCADENA)
                        mFALTAS = DRS.Length

                        ' Type P rows in the same range are counted into mINCAPACIDADES. Each one
                        ' removes a day from the prorated premium.
                        mCADENA = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')"
                        DRS = gdtFALTAS.Select(mCADENA)
                        mINCAPACIDADES = DRS.Length

                        ' Rows in gdtINCAPACIDADES for the same range are counted into mDOMINGOS.
                        ' These also reduce the paid days.
                        mCADENA = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        DRS = gdtINCAPACIDADES.Select(mCADENA)
                        mDOMINGOS = DRS.Length

                        ' Applies when the last movement is A or R and falls inside the period.
                        ' The days run from that date to period end inclusive, capped at 15.
                        ' Example: a movement on the 10th with the period ending on the 15th gives
                        ' 5 + 1 = 6.
                        If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                            mDIASPERIODO = VB.DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                            mDIASPERIODO = IIf(mDIASPERIODO <= 15, mDIASPERIODO, 15)
                        End If

                End Select

                Select Case mTRABAJADOR.TipoTrabajador.Trim
                    Case "CA", "CB", "CC", "CE", "CEA", "CEB", "CEC", "CAB"
                        ' A C-type worker who entered during the period is paid per day for
                        ' DVIG+DIAS+DPEND days. mBANDERA blocks the second proration at the end.
                        ' Example: mSMDA 100, Cp 0.1 and 10 days give 100*0.1*30/2 = 150, then
                        ' 150/15*10 = 100.
                        If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                            mDIASPERIODO = CInt(.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                            .Item("41").Total = mSMDA * gPARAMS02.PremioAsistenciaCp * 30 / 2 / 15 * mDIASPERIODO
                            mBANDERA = True
                        Else
                            .Item("41").Total = mSMDA * gPARAMS02.PremioAsistenciaCp * 30 / 2
                        End If

                    Case "CD" : .Item("41").Total = 0

                    Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                        ' Half a 30-day month of mSMDA times the type's percentage. Example:
                        ' 100*0.1*15 = 150. The SB, SBB and SBF types have a percentage of 0, so
                        ' they get 0 here.
                        .Item("41").Total = mSMDA * mPORCIENTO * 30 / 2

                    Case "SBA", "SBD", "SBE", "SBG"
                        ' A single F or S row cancels the premium for these types.
                        If mFALTAS > 0 Then
                            .Item("41").Total = 0

                        Else
                            ' Incapacity and gdtINCAPACIDADES rows are subtracted from the paid
                            ' days, which default to 15 when no entry date applied. Example: mSMD
                            ' 100 and 7.5 give 375 per half month, or 25 per day. With 2 rows,
                            ' that is 25*13 = 325.
                            If (mINCAPACIDADES > 0) Or mDOMINGOS > 0 Then
                                If mDIASPERIODO = 0 Then mDIASPERIODO = 15
                                .Item("41").Total = ((mSMD * mPORCIENTO) / 2 / 15) * (mDIASPERIODO - (mINCAPACIDADES + mDOMINGOS))
                            Else
                                If mDIASPERIODO = 0 Then
                                    .Item("41").Total = (mSMD * mPORCIENTO) / 2
                                Else
                                    .Item("41").Total = ((mSMD * mPORCIENTO) / 2 / 15) * mDIASPERIODO
                                End If

                            End If
                        End If

                End Select
                ' For C types with absences that were not already prorated at entry, the 15-day
                ' amount is scaled to DVIG+DIAS+DPEND. Example: 150/15*12 = 120.
                If (Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "C") And mTRABAJADOR.DiasAusentismo > 0 And (Not mBANDERA) Then
                    .Item("41").Total = (.Item("41").Total / 15) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                Else
                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                            .Item("41").Total = (.Item("41").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)

                        Case "SBA", "SBD", "SBE", "SBG"
                            ' SBA-group workers are prorated by period days only in the untouched
                            ' full-period case from the line-116 branch. Every other path was
                            ' already sized by days or zeroed.
                            If mFALTAS = 0 And (mDIASPERIODO = 0 And mINCAPACIDADES = 0 And mDOMINGOS = 0) Then .Item("41").Total = (.Item("41").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)

                    End Select

                End If
                ' The premium is accumulated into both "PGR1" and "PERC" and counted entirely as
                ' taxable.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                .Item("41").Exento = 0#
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings fund concept "42". A captured Cap1 is used when "42" is captured.
    ''' Otherwise a percentage of concepts 01+20 is taken, or a per-day ceiling applies when the
    ''' salary-based estimate exceeds that ceiling, and proportional shares of concepts 05 and 14
    ''' are added. The whole amount is exempt and is copied to "67A", "67" and "EX42".
    ''' </summary>
    Public Overridable Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
            End With
            With mTRABAJADOR
            End With

            With mCONCEPTOS
                Dim mSMD As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim mSDPC As Integer = Nothing
                Dim mDPC As Integer = Nothing
                Dim mPCT As Double = Nothing
                Dim mPCT_NOM_ADI As Double = Nothing
                Dim mPCT_AEC As Double = Nothing
                Dim mMNSMP As Double = 0
                Dim mCALCULO As Double = Nothing

                ' Worked example: with mSMD 100 this is 100*30.4166*10*0.13 = 3954.158, halved to
                ' 1977.079 for the half-month period.
                mMNSMP = mSMD * 30.4166 * 10 * 0.13 'Monto Máximo del Salario Mínimo del Periodo
                mMNSMP = mMNSMP / 2
                mSDPC = mPERIODO.Dias
                ' Unlike the premium, DPEND is not counted in these paid days.
                mDPC = CInt(.Item("DVIG").Total + .Item("DIAS").Total)

                '--------------------------CAPTURADO-----------------------'
                If .Item("42").Capturado Then
                    ' When captured, Cap2 and Cap3 are ignored. A zero Cap1 means no contribution.
                    If .Item("42").Cap1 <> 0 Then
                        mCALCULO = .Item("42").Cap1
                    Else
                        mCALCULO = 0
                    End If

                Else

                    '------------------------CAPTURADO------------------------'

                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SAA" Or mTRABAJADOR.TipoTrabajador.Trim = "SAB" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Or mTRABAJADOR.TipoTrabajador.Trim = "SBA" Or mTRABAJADOR.TipoTrabajador.Trim = "SBB" Or mTRABAJADOR.TipoTrabajador.Trim = "SBC" Or mTRABAJADOR.TipoTrabajador.Trim = "SBD" Or mTRABAJADOR.TipoTrabajador.Trim = "SBE" Or mTRABAJADOR.TipoTrabajador.Trim = "SBF" Or mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then
                        ' The S-prefixed types use FondoAhorroSp and all others use FondoAhorroCp.
                        ' This list includes SBC, which the premium does not handle.
                        mPCT = gPARAMS02.FondoAhorroSp
                    Else
                        mPCT = gPARAMS02.FondoAhorroCp
                    End If

                    ' The full-period estimate only decides the branch. Example: SueldoDiario 200,
                    ' 15 days and a rate of 0.13 give 390, which is at most 1977.08, so the result
                    ' is (01+20)*0.13. Above the ceiling, it becomes ceiling/15 times mDPC.
                    mCALCULO = mTRABAJADOR.SueldoDiario * mSDPC * mPCT

                    If mCALCULO <= mMNSMP Then
                        mCALCULO = (.Item("01").Total + .Item("20").Total) * mPCT
                    Else
                        mCALCULO = (mMNSMP / 15) * mDPC
                    End If

                    '-----------------------CUANDO SON DEUDORES----------------'

                    If .Item("05").Total >= 0 Then
                        ' The test also passes when concept "05" is zero, giving 0. Above the
                        ' ceiling, the share becomes the per-period-day ceiling times the number
                        ' of days that "05" represents at the daily salary.
                        mPCT_NOM_ADI = .Item("05").Total * mPCT
                        If mPCT_NOM_ADI > mMNSMP Then mPCT_NOM_ADI = (mMNSMP / mSDPC) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                    End If

                    ' Concept "14" adds its share only when nonzero. Otherwise mPCT_AEC stays 0.
                    If .Item("14").Total <> 0 Then
                        mPCT_AEC = .Item("14").Total * mPCT
                    End If
                    '-----------------------CUANDO SON DEUDORES----------------'

                    mCALCULO = mCALCULO + mPCT_NOM_ADI
                    mCALCULO = mCALCULO + mPCT_AEC
                End If

                ' Type CE zeroes only "42" and "EX42". "67A", "67", "EXEN" and the "42"
                ' Exento/Gravado fields are left unchanged. Other types add the amount to "EXEN"
                ' but not to "PGR1" or "PERC", and their Gravado comes out 0.
                If mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                    .Item("42").Total = 0                                                   'CONCEPTO FONDO DE AHORRO
                    .Item("EX42").Total = 0
                Else
                    .Item("42").Total = mCALCULO
                    .Item("67A").Total = mCALCULO
                    .Item("67").Total = mCALCULO
                    .Item("EX42").Total = mCALCULO                                          'CONCEPTO FONDO DE AHORRO EXENTO
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX42").Total
                    .Item("42").Exento = mCALCULO                                           'CONCEPTO FONDO DE AHORRO EXENTO
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento            'CONCEPTO FONDO DE AHORRO GRAVADO
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept "42A" takes the first nonzero of Cap1, Cap2, Cap3. If all are zero, Total keeps its
    ''' prior value, which is still added to "PGR1" (not "PERC") as fully taxable.
    ''' </summary>
    Public Function p_42A_FONDO_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("42A").Cap1 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf .Item("42A").Cap2 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf .Item("42A").Cap3 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("42A").Total
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_FONDO_AHORRO_DIC_() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same capture precedence and accumulation as "42A", applied to concept "42B".
    ''' </summary>
    Public Function p_42B_INTERES_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("42B").Cap1 <> 0 Then
                    .Item("42B").Total = .Item("42B").Cap1
                ElseIf .Item("42B").Cap2 <> 0 Then
                    .Item("42B").Total = .Item("42B").Cap2
                ElseIf .Item("42B").Cap3 <> 0 Then
                    .Item("42B").Total = .Item("42B").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("42B").Total
                .Item("42B").Exento = 0
                .Item("42B").Gravado = .Item("42B").Total - .Item("42B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42B_INTERES_FONDO_AHORRO_() : " & ex.Message)
            Exit Function
        End Try
    End Function

End Class
