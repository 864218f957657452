' Payroll formulas for one worker and one period, covering perceptions and deductions. Each method
' reads and writes entries of a keyed concept collection for the current run (Total, Exento,
' Gravado), reads month-to-date figures from a second collection (AcumuladoMensual), and takes
' settings from the global gPARAMS02. A captured entry (Capturado, Cap1 to Cap3) generally
' overrides the computed figure. Several perception methods add their taxable part into the PGR1
' or PSGR concepts, which the ISR methods later read as their taxable base, so those perceptions
' must run first and only once per calculation. Errors are caught and shown in a message box, so
' concepts already written stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.CORE.EXTENSIONES.SERVICIOS
Imports LORVAVEX.ESPIRIT.ENUMERACIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.NOMINA.ENUMERACIONES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Computes concept 45 and the exempt part of it, copies that exempt part into 49 and EX49, and
    ''' adds the taxable rest to PSGR. The projected day count comes from the current period's day
    ''' concepts, or from the hire date when the worker joined inside the period. The amount is
    ''' either captured, a fixed monthly figure prorated for category "S", or a share of the daily
    ''' wage. It is then capped by a wage-based ceiling and split against a monthly exempt
    ''' allowance.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_45_ValesDespensa
        Try
            Dim DiasProyectados As Double
            Dim SalarioMinimo As Double
            Dim LimiteEXENTO As Double
            Dim Total As Double
            Dim PosiblesDias As Double
            Dim ProporcionVales As Double
            Dim LimitePercepcion As Double
            Dim Exento As Double
            Dim salariominimogeneralvigente As Double = 0.0
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim DiasIncapacidadTotales As Double = 0
                            'DIAS TOTALES
                            DiasProyectados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            DiasProyectados = DiasProyectados - .Item("DAUS").Total
                            DiasProyectados = DiasProyectados + .Item("DIASO").Total
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                ' A hire date inside the period replaces the concept-based count
                                ' entirely, absences included. The count runs from the hire date
                                ' to the period end, both days included, so a hire on the 10th
                                ' with a period ending on the 15th gives 6.
                                DiasProyectados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If
                            ' The same day formula, applied to this month's accumulated values
                            ' from mANUALES.
                            DiasIncapacidadTotales = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            DiasIncapacidadTotales = DiasIncapacidadTotales - mANUALES.Item("DAUS").AcumuladoMensual
                            DiasIncapacidadTotales = DiasIncapacidadTotales + mANUALES.Item("DIASO").AcumuladoMensual
                            PosiblesDias = DiasProyectados + DiasIncapacidadTotales
                        End With
                    End With
                End With
            End With
            Dim DiasDelMes As Integer
            ' The calendar length of the month in which the period starts. Category "S" uses it to
            ' prorate its fixed monthly amounts.
            DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The ceiling base and the exempt base are chosen separately. AplicaUma is compared
            ' with the string "SI", while Exento_UMA is a boolean. Each picks either the
            ' UMA_Diario or the SalarioMinimoDf daily value, so the two bases can differ.
            SalarioMinimo = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            salariominimogeneralvigente = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Ceiling on the computed amount: the daily base times (15 + DPEND days). With a base
            ' of 100 and 2 DPEND days, the ceiling is 1700.
            LimitePercepcion = (SalarioMinimo * (15 + mCONCEPTOS("DPEND").Total))
            ' Monthly exempt allowance: the base times 30, less what EX49 has already exempted
            ' this month, floored at zero. With a base of 100 and 2500 already exempt, 500
            ' remains.
            LimiteEXENTO = salariominimogeneralvigente * 30
            LimiteEXENTO = LimiteEXENTO - mANUALES.Item("EX49").AcumuladoMensual
            LimiteEXENTO = IIf(LimiteEXENTO <= 0, 0, LimiteEXENTO)
            Total = 0
            ' A captured amount is taken as-is, without the LimitePercepcion cap. Only the exempt
            ' split is applied to it.
            If mCONCEPTOS.Item("45").Capturado = True Then
                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                    Total = mCONCEPTOS.Item("45").Cap1
                Else
                    Total = 0
                End If
                If Total > LimiteEXENTO Then
                    Exento = LimiteEXENTO
                Else
                    Exento = Total
                End If
            Else
                ' For category "S" only, company "002" with TipoFactor "SPA" or "SNA" sets a
                ' monthly figure. Any other combination leaves Total at 0, so nothing is written.
                ' Proration example: 580 / 30 * 15 = 290.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.TipoFactor.Trim = "SPA" Then Total = 580
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.TipoFactor.Trim = "SNA" Then Total = 625
                    Total = (Total / DiasDelMes) * DiasProyectados
                Else
                    ' Other categories get the daily wage times the days times ValesDespensaCp.
                    ' With a wage of 400, 15 days and a factor of 0.1, the amount is 600.
                    ProporcionVales = gPARAMS02.ValesDespensaCp
                    Total = mTRABAJADOR.SueldoDiario * DiasProyectados * ProporcionVales
                End If
                If Total > LimitePercepcion Then Total = LimitePercepcion
                If Total > LimiteEXENTO Then
                    Exento = LimiteEXENTO
                Else
                    Exento = Total
                End If
            End If
            ' Concepts are written only for a positive amount, so a zero result leaves earlier
            ' values untouched. PSGR is added to rather than set, so a second call in the same run
            ' would count the taxable part twice.
            If Total > 0 Then
                mCONCEPTOS.Item("45").Total = Total
                mCONCEPTOS.Item("45").Exento = Exento
                mCONCEPTOS.Item("49").Total = Exento
                mCONCEPTOS.Item("EX49").Total = Exento
                mCONCEPTOS("PSGR").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A after resetting it to 0 and loading the worker's kardex data. The
    ''' amount is Cap1 when captured, otherwise 10% of daily wage times projected days, and only for
    ''' period categories starting with "M". It is always capped at the daily base times the
    ''' projected days and is fully taxable. Unlike concept 45, it adds nothing to PGR1 or PSGR.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_45A_ComplementoVales
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
            End With

            With mTRABAJADOR
                .LoadKardexBasico()
            End With

            Dim SalarioMinimo As Double
            Dim DiasProyectados As Double
            'DIAS DE PROYECION
            With mANUALES
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasDelMes As Double
                        Dim TotalGravadoMes As Double
                        Dim DiasTotales As Double
                        DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        DiasProyectados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        ' Here DIASO is netted against DAUS before subtraction. With DAUS 2 and
                        ' DIASO 1, one day is removed.
                        DiasProyectados = DiasProyectados - (.Item("DAUS").Total - .Item("DIASO").Total)

                        TotalGravadoMes = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                        TotalGravadoMes = TotalGravadoMes - (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)
                        DiasTotales = DiasProyectados + TotalGravadoMes
                        SalarioMinimo = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Despite its name, PosiblesDias is an amount: the daily base times the
                        ' days. With a base of 100 and 15 days it is 1500, and it serves as the
                        ' 45A ceiling.
                        Dim PosiblesDias = SalarioMinimo * DiasProyectados
                        If .Item("45A").Capturado = True Then
                            .Item("45A").Total = .Item("45A").Cap1
                        Else
                            ' A period whose category does not start with "M" and that has no
                            ' capture keeps the 0 set at the top.
                            If Mid(mPERIODO.Categoria, 1, 1) = "M" Then
                                .Item("45A").Total = (mTRABAJADOR.SueldoDiario * DiasProyectados) * 0.1 'CONSIDERACIONES DEL REGLAMENTO
                            End If

                        End If
                        ' The cap also applies to captured values. When the projected days are 0,
                        ' any positive 45A is cut to 0.
                        If .Item("45A").Total > PosiblesDias Then .Item("45A").Total = PosiblesDias
                        .Item("45A").Exento = 0
                        .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when Subsidio_Incap is not NO_APLICA. The first nonzero capture
    ''' wins: Cap1 days at 40% of the daily wage (wage 300 and 5 days give 600), Cap2 days at the
    ''' full wage, or Cap3 as a fixed amount. If all three are zero, Total keeps its prior value.
    ''' The GRAVADO_PERC setting makes the whole total taxable and EXCENTO makes it all exempt. Any
    ''' other setting leaves Exento and Gravado untouched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_46_SUBSIDIO_POR_INCAP_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap <> SUBSIDIOINCAPACIDAD.NO_APLICA Then
                        If .Item("46").Cap1 <> 0 Then 'Si es de caja la incapacidad
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If
                        If gPARAMS02.Subsidio_Incap = SUBSIDIOINCAPACIDAD.GRAVADO_PERC Then
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = SUBSIDIOINCAPACIDAD.EXCENTO Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first nonzero of Cap1, Cap2 and Cap3 as the amount itself, with no
    ''' conversion by wage or hours. It adds that amount to PGR1 so the ISR base includes it, and
    ''' marks it fully taxable. When nothing is captured, the prior Total is what gets added.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_50_AJUSTE_SUELDOS_NETOS_
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then 'a pesos
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then 'a dias
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then 'a horas
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' PGR1 is accumulated here, so this must run before the ISR methods and only once
                ' per calculation.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 50, for concept 56B: the first nonzero capture becomes the total, is
    ''' added to PGR1 and is all taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_56B_RembolsoInfonavit
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 890Z is only ever set from Cap1 when captured. Otherwise its Total is left as it
    ''' was.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_890Z_AJUSTE_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado = True Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            Exit Function
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Concept 590Z is only ever set from Cap1 when captured. Otherwise its Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_590Z_AJUSTE_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado = True Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51B, the tax on amounts whose concept is flagged Reglamento 86 (08A, the
    ''' taxable part of 31, and 31A), using a marginal rate. The baseline is tax on 30 days of
    ''' salary. For each flagged amount, a monthly share (amount / 365 * 30.4) is added to the
    ''' salary and the tax recomputed. The tax difference divided by that share gives a rate, which
    ''' applies to the whole amount. Example: a 3650 amount gives a 304 share, so a tax rise of 30.4
    ''' gives rate 0.1 and 365 of tax.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
    'Implements I_FORMULARIO.d_51x_REGLAMENTO_86_PTU_

        ' ENTRO POR ISR REGLAMENTO 86 EN PTU 

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS


        Dim ue As Double
        Dim uf As Double
        Dim ug As Double
        Dim uh As Double

        Dim SueldoMensual As Double
        Dim aguinaldo As Double

        Dim Sum_86_ISPT_Real As Double = 0

        Dim impuestos_A As New CLS_IMPUESTOS

        Dim impuestos_B As New CLS_IMPUESTOS

        Dim impuestos_C As New CLS_IMPUESTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS
            Dim _Dias As Integer
            _Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' A fixed 30 days is used here rather than the calendar month length.
            SueldoMensual = mTRABAJADOR.SueldoDiario * 30

            Dim Sum_86_A As Double = 0
            Dim Sum_86_B As Double = 0

            ' impuestos_A holds the baseline tax on salary alone, and every block below compares
            ' against it. impuestos_B is recomputed in each block, so the differences do not
            ' stack.
            impuestos_A.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            ' A captured 51B returns right after the baseline calculation, with none of the
            ' flagged amounts applied.
            If mCONCEPTOS_.Item("51B").Capturado = True Then
                mCONCEPTOS_.Item("51B").Total = mCONCEPTOS_.Item("51B").Cap1
                Return Nothing
            End If


            'aguinaldo
            If (mCONCEPTOS_.Item("08A").Reglamento = 86) Then
                uf = (mCONCEPTOS_.Item("08A").Total)
                ug = uf / 365 * 30.4
                ue = SueldoMensual + ug

                impuestos_B.CalculoReglamento113SinSubsEmp_(ue)

                Dim isptConAguinaldo As Double

                isptConAguinaldo = impuestos_B.ISPT - impuestos_A.ISPT

                Dim isptConAguinaldo_porUnidad As Double

                ' A zero share, from a zero amount, skips the division and contributes nothing.
                If ug <> 0 Then
                    isptConAguinaldo_porUnidad = isptConAguinaldo / ug

                    Sum_86_ISPT_Real = uf * isptConAguinaldo_porUnidad

                Else
                    Sum_86_ISPT_Real = 0
                End If
            Else
                Sum_86_ISPT_Real = 0
            End If
            'PTU
            If (mCONCEPTOS_.Item("31").Reglamento = 86) Then
                ' For concept 31 only the taxable part counts: total minus EX31.
                uf = mCONCEPTOS_.Item("31").Total - mCONCEPTOS_.Item("EX31").Total
                ug = uf / 365 * 30.4
                ue = SueldoMensual + ug

                impuestos_B.CalculoReglamento113SinSubsEmp_(ue)

                Dim isptConAguinaldo As Double

                isptConAguinaldo = impuestos_B.ISPT - impuestos_A.ISPT

                Dim isptConAguinaldo_porUnidad As Double

                If ug <> 0 Then
                    isptConAguinaldo_porUnidad = isptConAguinaldo / ug
                    Sum_86_A += uf * isptConAguinaldo_porUnidad
                Else
                    Sum_86_A += 0
                End If
            Else
                Sum_86_A += 0
            End If

            If (mCONCEPTOS_.Item("31A").Reglamento = 86) Then
                ' For concept 31A the full total is used.
                uf = mCONCEPTOS_.Item("31A").Total
                ug = uf / 365 * 30.4
                ue = SueldoMensual + ug

                impuestos_B.CalculoReglamento113SinSubsEmp_(ue)

                Dim isptConAguinaldo As Double

                isptConAguinaldo = impuestos_B.ISPT - impuestos_A.ISPT

                Dim isptConAguinaldo_porUnidad As Double

                If ug <> 0 Then
                    isptConAguinaldo_porUnidad = isptConAguinaldo / ug
                    Sum_86_A += uf * isptConAguinaldo_porUnidad
                Else
                    Sum_86_A += 0
                End If
            Else
                Sum_86_A += 0
            End If


            ' Both sums are combined, and a negative result is floored at zero.
            mCONCEPTOS_.Item("51B").Total = Sum_86_A + Sum_86_ISPT_Real

            If mCONCEPTOS_.Item("51B").Total < 0 Then mCONCEPTOS_.Item("51B").Total = 0
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Delegates all of the ISR calculation to CalculaISRNominaSegunTabla with the same worker,
    ''' period and concepts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_51_ISPT_SegunTabla
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR (IMP1), the credit (CRED) and the net result, which goes to 51 when positive or
    ''' 51A when negative. The taxable base comes from PGR1 + PSGR for the month. At month end, the
    ''' full month's income is taxed and what was already withheld (IMP1) or already given (CRED) is
    ''' subtracted. In other periods, income is scaled to DiasProyecta days, taxed, and scaled back
    ''' to the period's days. At month end a negative IMP1 is either turned into a refund in 800 or
    ''' cleared, depending on Aplica_Dev_ISR. Captured 51 or 51A values override everything.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_51_ISPT_
        Try
            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim ProporcionISPT As Double
                Dim TotalDiasPAAG As Double
                Dim BaseIsptLimiteInfe As Double
                Dim BaseIsptCuotaFija As Double
                Dim BaseIsptPorcentaje As Double
                Dim BaseIsptTotal As Double
                Dim CreditoAplicado As Double
                Dim CreditoFinal As Double
                Dim Dias2 As Double
                Dim Dif As Double
                Dim DiasIncapacidad As Double
                Dim DiasVacaciones As Double
                Dim dr As System.Data.DataTable
                Dim Subsidio As Double

                Dim proyeccionDias As Double

                Dim dias_proyeccion As Double
                Dim base_impuesto As Double
                Dim factor_anualizado As Double

                With mCONCEPTOS_

                    ' DiasProyecta is the projection length used to annualise this period's income
                    ' to a full month and back again.
                    dias_proyeccion = gPARAMS02.DiasProyecta 'REEMPLAZO DEL DIA DEL CALCULO

                    ProporcionISPT = dias_proyeccion

                    'DIAS TOTALES
                    TotalDiasPAAG = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    TotalDiasPAAG = TotalDiasPAAG - .Item("DAUS").Total

                    DiasIncapacidad = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + mANUALES_.Item("DIASC").AcumuladoMensual

                    DiasIncapacidad = DiasIncapacidad - mANUALES_.Item("DAUS").AcumuladoMensual
                    'DIAS TOTALES
                    Dias2 = TotalDiasPAAG + DiasIncapacidad
                    'Obtener Ingresos gravados Mensuales
                    If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                        ' At month end the base is the month-to-date taxable income plus this
                        ' run's. Otherwise that same sum is scaled: 6000 over 15 days with
                        ' DiasProyecta of 30 gives a base of 12000.
                        If mPERIODO_.IsMesFin = True Then
                            Dif = IIf(TotalDiasPAAG > 0, mANUALES_.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES_.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                        Else
                            Dif = IIf(TotalDiasPAAG > 0, (mANUALES_.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES_.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / TotalDiasPAAG * ProporcionISPT, 0)
                        End If
                        ' A captured PGR1 replaces both the concept and the base with the first
                        ' nonzero capture.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Dif = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            Dif = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            Dif = .Item("PGR1").Total
                        End If
                        ' The bracket rows are looked up by the base. Table 113 supplies
                        ' LimiteInferior, CuotaFija and the Excedente percentage. Table 115
                        ' supplies the credit.
                        Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Dif)
                        Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Dif)
                        Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Dif)

                        'ISPT
                        BaseIsptLimiteInfe = Tabla113.LimiteInferior : BaseIsptCuotaFija = Tabla113.CuotaFija : BaseIsptPorcentaje = (Tabla113.Excedente / 100)
                        ' Tax = (base - lower limit) * rate + fixed fee. With a base of 12000, a
                        ' limit of 10000, 10% and a fee of 1000, the tax is 1200.
                        BaseIsptTotal = ((Dif - BaseIsptLimiteInfe) * BaseIsptPorcentaje) + BaseIsptCuotaFija
                        'Obtener ISPT Proyectado
                        If mPERIODO_.IsMesFin = True Then
                            BaseIsptTotal = BaseIsptTotal - mANUALES_.Item("IMP1").AcumuladoMensual
                        Else
                            ' The projected tax is scaled back to the period's days: 1200 / 30 *
                            ' 15 = 600.
                            BaseIsptTotal = BaseIsptTotal / ProporcionISPT * TotalDiasPAAG
                        End If
                        .Item("IMP1").Total = BaseIsptTotal
                        If .Item("IMP1").Capturado = True Then .Item("IMP1").Total = .Item("IMP1").Cap1
                        .Item("SUBS").Total = 0
                        CreditoFinal = Tabla115.CuotaFija
                        'OBTIENE ISR A RETENER PROPORCIONAL EN FINIQUITOS
                        If mPERIODO_.IsMesFin = True Then
                            ' At month end the credit already given this month is removed, and the
                            ' rest is prorated by TotalDiasPAAG over the period's Dias.
                            CreditoFinal = CreditoFinal - mANUALES_.Item("CRED").AcumuladoMensual
                            CreditoFinal = CreditoFinal / mPERIODO_.Dias * TotalDiasPAAG
                        Else
                            CreditoFinal = (CreditoFinal) / ProporcionISPT * TotalDiasPAAG
                        End If
                        .Item("CRED").Total = CreditoFinal

                        If .Item("CRED").Capturado = True Then .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If
                    ' A difference of exactly zero writes neither 51 nor 51A, so both keep
                    ' whatever values they held before.
                    Dif = .Item("IMP1").Total - .Item("CRED").Total
                    If Dif > 0 Then
                        .Item("51").Total = Dif
                        .Item("51A").Total = 0
                    ElseIf Dif < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = Dif
                    End If


                    ' Month-end adjustment. Taxable days are the period's and the month's DVIG +
                    ' SEPD + DPEND + DVAC, less DAUS and the absolute value of DINCAP.
                    If mPERIODO_.IsMesFin = True And .Item("PERC").Total > 0 Then

                        Dim dias = Date.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
                        Dim _DiasGrav As Double = 0.0

                        _DiasGrav += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total


                        ' DINCAP is subtracted as an absolute value, so a negative DINCAP still
                        ' reduces the days.
                        _DiasGrav -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                        _DiasGrav += mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual

                        _DiasGrav -= mANUALES_.Item("DAUS").AcumuladoMensual + IIf(mANUALES_.Item("DINCAP").AcumuladoMensual < 0, mANUALES_.Item("DINCAP").AcumuladoMensual * -1, mANUALES_.Item("DINCAP").AcumuladoMensual)

                        If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                            ' When refunds apply, the negative IMP1 becomes a positive 800, and
                            ' 51A becomes the credit prorated by taxable days over the calendar
                            ' month, with its sign flipped.
                            .Item("800").Total = .Item("IMP1").Total * -1

                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / dias) * _DiasGrav * -1
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            ' When refunds do not apply, a negative IMP1 clears IMP1, CRED, 51 and
                            ' 51A.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                    End If

                    ' Captures are checked last. If both 51 and 51A are captured, 51A wins because
                    ' it is applied second.
                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR by projecting this run's PGR1 over the periods left in the month, including
    ''' this one. The monthly tax and credit are computed, the amounts already taken this month are
    ''' subtracted, and the remainder is spread evenly over those periods. Only PGR1 feeds the base
    ''' here; PSGR is not included. The net result goes to 51 or 51A as in d_51_ISPT_, and captures
    ''' take the first nonzero of Cap1 to Cap3.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_51_ISPT_Proyecta
        Try
            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim BaseIsptCuotaFija As Double
                Dim BaseIsptLimiteInfe As Double
                Dim BaseIsptPorcentaje As Double
                Dim BaseIsptTotal As Double
                Dim CreditoFinal As Double
                Dim Dif As Double
                ' With 4 sequences in the month and the current one at 2, three periods remain.
                ' The count is floored at 1 to avoid dividing by zero or a negative.
                Dim secuenciasRestantes As Integer = mPERIODO_.SecuenciasMes - (mPERIODO_.SecuenciaActual) + 1
                If secuenciasRestantes <= 0 Then secuenciasRestantes = 1

                With mCONCEPTOS_
                    'Obtener Ingresos gravados Mensuales
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Dif = .Item("PGR1").Total
                    Else
                        ' The projected monthly income is this run's PGR1 times the periods
                        ' remaining plus the month-to-date PGR1. With 1000 * 3 + 1000, the base is
                        ' 4000.
                        Dif = .Item("PGR1").Total * secuenciasRestantes + mANUALES_.Item("PGR1").AcumuladoMensual
                    End If
                    ' The test uses this run's PGR1 Total, so a zero current income zeroes IMP1,
                    ' CRED and SUBS even when earlier income exists.
                    If .Item("PGR1").Total > 0 Then
                        Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Dif)
                        Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Dif)
                        Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Dif)
                        'Obtener ISPT Proyectado
                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            'ISPT
                            BaseIsptLimiteInfe = Tabla113.LimiteInferior : BaseIsptCuotaFija = Tabla113.CuotaFija : BaseIsptPorcentaje = (Tabla113.Excedente / 100)
                            BaseIsptTotal = ((Dif - BaseIsptLimiteInfe) * BaseIsptPorcentaje) + BaseIsptCuotaFija
                            .Item("IMP1").Total = BaseIsptTotal - mANUALES_.Item("IMP1").AcumuladoMensual
                        End If
                        'Obtener Credito al salario proyectado
                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            CreditoFinal = Tabla115.CuotaFija
                            CreditoFinal = CreditoFinal - mANUALES_.Item("CRED").AcumuladoMensual
                            .Item("CRED").Total = CreditoFinal
                        End If
                        ' Captured IMP1 and CRED are also divided by the periods remaining. A
                        ' monthly tax of 2000 with 800 already withheld and three periods left
                        ' gives 400.
                        .Item("IMP1").Total = .Item("IMP1").Total / secuenciasRestantes
                        .Item("CRED").Total = .Item("CRED").Total / secuenciasRestantes
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If
                    Dif = .Item("IMP1").Total - .Item("CRED").Total
                    If Dif > 0 Then
                        .Item("51").Total = Dif
                        .Item("51A").Total = 0
                    ElseIf Dif < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = Dif
                    End If

                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If

                    ' The 51A capture is checked after 51, so it wins when both are captured.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates all of the ISR calculation to CalculaISRNominaIncisoCMixto, passing Operacion
    ''' through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String) As Object 'Implements I_FORMULARIO.d_51_ISPT_ProyectaSUBSMen
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region

End Class
