' Computes the period totals of the withholding concepts keyed "51", "51A", "51B", "51C", "51D"
' and "51E", plus IMP1, CRED, SUBS and SUBN, for one worker. Each method receives the worker, the
' period and the concept collection, and some also receive month accumulations ("mANUALES") and
' balances ("mSALDOS"). The ISPT methods read the PGR1 base, look up bracket rows from the 113,
' 114 and 115 tables, apply the lower limit, the rate and the fixed quota, and write Total values
' into the shared collection in place. The regulation methods then add or override totals, and
' REGLAMENTO_86 can zero 51, 51A, IMP1 and CRED, so it only has that effect when it runs after an
' ISPT method. A captured value (Capturado, Cap1 to Cap3) usually replaces the computed one, and
' each method shows an exception in a message box without rethrowing, which leaves earlier writes
' in place.
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

#Region "ISPT"
    ''' <summary>
    ''' Projects the month from sequences. The base is the current PGR1 total times the remaining
    ''' sequences, plus the PGR1 already accumulated in the month. Tax and credit for the whole
    ''' month, less what was already accumulated, are then spread evenly over the remaining
    ''' sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim ingresoGravado_BaseCalcu As Double
        Dim depuro As CLS_COLLECTION_CONCEPTOS
        Dim cuotafija As Double
        Dim acredito As Double
        Dim Saldo As Double
        Dim tablaIsptNormal As CLS_TABLAS_IMPUESTOS
        Dim tablaSubsidio As CLS_TABLAS_IMPUESTOS
        Dim tablaCredito As CLS_TABLAS_IMPUESTOS
        Dim calpero As CLS_PERIODO
        Dim SecuenciasRestantes As Integer
        Dim limiteInferior As Double
        Dim port As CLS_TRABAJADORc
        Try
            port = mTRABAJADOR
            depuro = mCONCEPTOS
            calpero = mPERIODO
            anuales = mANUALES
            ' The +1 counts the current sequence, so SecuenciasMes 4 and SecuenciaActual 2 give 3.
            ' Clamping to 1 keeps the divisions by SecuenciasRestantes further down from being by
            ' zero or a negative number once the current sequence passes the month's count.
            SecuenciasRestantes = CInt(calpero.SecuenciasMes - calpero.SecuenciaActual) + 1
            If SecuenciasRestantes <= 0 Then
                SecuenciasRestantes = 1
            End If
            ' A captured PGR1 is taken as the monthly base as it stands, with no multiplication by
            ' remaining sequences and no accumulation added.
            If depuro("PGR1").Capturado Then
                depuro("PGR1").Total = depuro("PGR1").Cap1
                ingresoGravado_BaseCalcu = depuro("PGR1").Total
            Else
                ingresoGravado_BaseCalcu = depuro("PGR1").Total * SecuenciasRestantes + anuales("PGR1").AcumuladoMensual
            End If
            'Del ingreso gravado por mes
            If depuro("PGR1").Total > 0 Then

                ' Reached only when the current PGR1 total is positive; otherwise IMP1, CRED and
                ' SUBS are forced to zero. The rows are chosen by the projected monthly base, not
                ' by the period amount.
                tablaIsptNormal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoGravado_BaseCalcu)
                tablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoGravado_BaseCalcu)
                tablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoGravado_BaseCalcu)

                If depuro("IMP1").Capturado Then
                    depuro("IMP1").Total = depuro("IMP1").Cap1
                Else
                    limiteInferior = tablaIsptNormal.LimiteInferior
                    cuotafija = tablaIsptNormal.CuotaFija
                    Dim excedentePor As Double = tablaIsptNormal.Excedente / 100
                    ' Bracket formula. For example, base 4000, LimiteInferior 3000, Excedente 10
                    ' (taken as 0.10) and CuotaFija 50 give 1000 * 0.10 + 50 = 150.
                    Dim ispt As Double = (ingresoGravado_BaseCalcu - limiteInferior) * excedentePor + cuotafija
                    ' Subtracting the IMP1 already accumulated leaves only what is still owed for
                    ' the month; the division by remaining sequences comes later.
                    depuro("IMP1").Total = ispt - anuales("IMP1").AcumuladoMensual

                End If

                'AWP CREDITO
                If depuro("CRED").Capturado Then
                    depuro("CRED").Total = depuro("CRED").Cap1
                Else
                    ' The credit is the row's CuotaFija alone, with no rate applied to the excess.
                    acredito = tablaCredito.CuotaFija
                    depuro("CRED").Total = acredito - anuales("CRED").AcumuladoMensual
                End If

                ' Both values are divided here, the captured ones included. A captured IMP1 or
                ' CRED is therefore treated as a monthly amount: Cap1 300 with 3 remaining
                ' sequences yields 100.
                depuro("IMP1").Total = depuro("IMP1").Total / SecuenciasRestantes
                depuro("CRED").Total = depuro("CRED").Total / SecuenciasRestantes
            Else
                depuro("IMP1").Total = 0
                depuro("CRED").Total = 0
                depuro("SUBS").Total = 0
            End If

            'At end
            Saldo = depuro("IMP1").Total - depuro("CRED").Total

            ' A positive balance goes to 51 and a negative one to 51A, keeping its sign. A balance
            ' of exactly zero leaves both concepts with whatever totals they already had.
            If Saldo > 0 Then
                depuro("51").Total = Saldo
                depuro("51A").Total = 0
            ElseIf Saldo < 0 Then
                depuro("51").Total = 0
                depuro("51A").Total = Saldo
            End If
            ' A captured 51 takes the first non-zero value among Cap1, Cap2 and Cap3; if all three
            ' are zero, the computed total stays. Either way 51A is zeroed.
            If depuro("51").Capturado Then

                If depuro("51").Cap1 <> 0 Then
                    depuro("51").Total = depuro("51").Cap1
                ElseIf depuro("51").Cap2 <> 0 Then
                    depuro("51").Total = depuro("51").Cap2
                ElseIf depuro("51").Cap3 <> 0 Then
                    depuro("51").Total = depuro("51").Cap3
                End If
                depuro("51A").Total = 0

            End If
            ' Checked after 51, so when both are captured 51A wins and 51 ends at zero.
            If depuro("51A").Capturado Then
                If depuro("51A").Cap1 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap1
                ElseIf depuro("51A").Cap2 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap2
                ElseIf depuro("51A").Cap3 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap3
                End If
                depuro("51").Total = 0

            End If

        Catch ex As Exception
            ' Uses the worker key in the message; totals written before the failure are kept.
            MessageBox.Show("d_51_ISPT_Proyecta (" & port.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month from days instead of sequences. The base adds the current PGR1, the PGR1
    ''' accumulated in the month and the daily salary times the days left after this period. Tax and
    ''' credit are then prorated by the ratio of wIngresoProyectado to the projected days, except on
    ''' the month-end period, where the monthly amount less the accumulated amount is taken.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim ingresoGravado_BaseCalcu As Double
        Dim depuro As CLS_COLLECTION_CONCEPTOS
        Dim cuotafija As Double
        Dim acredito As Double
        Dim Saldo As Double
        Dim tablaIsptNormal As CLS_TABLAS_IMPUESTOS
        Dim tablaSubsidio As CLS_TABLAS_IMPUESTOS
        Dim tablaCredito As CLS_TABLAS_IMPUESTOS
        Dim calpero As CLS_PERIODO
        Dim SecuenciasRestantes As Double
        Dim limiteInferior As Double
        Dim factor As Double
        Dim port As CLS_TRABAJADORc
        Dim DiasTotalesProy As Integer
        Dim wIngresoGravado As Integer
        Dim wDiasRestantes As Double
        Dim wDiasTotalesProy As Double
        Dim wDiasMes As Integer
        Dim wIngresoProyectado As Double

        Try
            port = mTRABAJADOR
            depuro = mCONCEPTOS
            calpero = mPERIODO
            anuales = mANUALES
            ' Computed as a whole number and clamped to at least 1, as in d_51_ISPT_Proyecta,
            ' though the variable is a Double here.
            SecuenciasRestantes = CInt(calpero.SecuenciasMes - calpero.SecuenciaActual) + 1
            If SecuenciasRestantes <= 0 Then
                SecuenciasRestantes = 1
            End If

            ' Any category other than "SEMANAL" gets 15 days. The IMP1 and CRED branches below act
            ' only for "SEMANAL" and "QUINCENAL", though, so for another category an uncaptured
            ' IMP1 or CRED keeps its previous total.
            DiasTotalesProy = IIf(calpero.Categoria = "SEMANAL", 7, 15)

            ' Example: SEMANAL with SecuenciasMes 4 and SecuenciaActual 2 gives 3 * 7 = 21 days,
            ' less the current 7, so 14 remaining days; wDiasTotalesProy stays 21 and wDiasMes is
            ' 28. On the month-end period both are 0.
            wDiasRestantes = IIf(calpero.IsMesFin, 0, (SecuenciasRestantes * DiasTotalesProy))
            If wDiasRestantes > 0 Then
                wDiasRestantes -= DiasTotalesProy
            End If
            wDiasTotalesProy = IIf(calpero.IsMesFin, 0, (SecuenciasRestantes * DiasTotalesProy))

            wDiasMes = calpero.SecuenciasMes * DiasTotalesProy

            'Proyectadod
            wIngresoProyectado = depuro("DVIG").Total + depuro("SEPD").Total + depuro("DVAC").Total
            ' Adds the month accumulations of DVIG, SEPD and DVAC to the current values and rounds
            ' with CInt into an Integer. Below it serves only in the zero test with
            ' wIngresoProyectado.
            wIngresoGravado = CInt(wIngresoProyectado + anuales("DVIG").AcumuladoMensual + anuales("SEPD").AcumuladoMensual + anuales("DVAC").AcumuladoMensual)
            If depuro("PGR1").Capturado Then
                depuro("PGR1").Total = depuro("PGR1").Cap1
                ingresoGravado_BaseCalcu = depuro("PGR1").Total
            Else
                ' Example: PGR1 2000, accumulated 2000, SueldoDiario 300 and 14 remaining days
                ' give 2000 + 2000 + 4200 = 8200.
                ingresoGravado_BaseCalcu = depuro("PGR1").Total + anuales("PGR1").AcumuladoMensual + port.SueldoDiario * wDiasRestantes
            End If
            'Del ingreso gravado por mes
            If depuro("PGR1").Total > 0 Then

                ' The rows are chosen by the projected monthly base.
                tablaIsptNormal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoGravado_BaseCalcu)
                tablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoGravado_BaseCalcu)
                tablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoGravado_BaseCalcu)

                If depuro("IMP1").Capturado Then
                    depuro("IMP1").Total = depuro("IMP1").Cap1
                Else
                    limiteInferior = tablaIsptNormal.LimiteInferior
                    cuotafija = tablaIsptNormal.CuotaFija
                    factor = tablaIsptNormal.Excedente / 100
                    Dim ispt As Double = (ingresoGravado_BaseCalcu - limiteInferior) * factor + cuotafija

                    ' Before month end, wDiasTotalesProy is at least 7 (sequences clamped to at
                    ' least 1), so the proration below never divides by zero. At month end it is
                    ' 0, but the month-end branch does not divide by it.
                    If calpero.Categoria = "SEMANAL" Then
                        If calpero.IsMesFin Then
                            ' When the current and accumulated DVIG, SEPD and DVAC sums are both
                            ' zero, IMP1 is zero even though PGR1 is positive.
                            If wIngresoGravado + wIngresoProyectado = 0 Then
                                depuro("IMP1").Total = 0
                            Else
                                depuro("IMP1").Total = ispt - anuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If wIngresoGravado + wIngresoProyectado = 0 Then
                                depuro("IMP1").Total = 0
                            Else
                                ' Example: ispt 800, accumulated IMP1 200, wDiasTotalesProy 21 and
                                ' wIngresoProyectado 7 give 600 / 21 * 7 = 200.
                                depuro("IMP1").Total = (ispt - anuales("IMP1").AcumuladoMensual) / wDiasTotalesProy * wIngresoProyectado
                            End If
                        End If
                    End If


                    ' Same as the weekly case at month end. Before month end the full ispt is
                    ' prorated without subtracting the accumulated IMP1.
                    If calpero.Categoria = "QUINCENAL" Then
                        If calpero.IsMesFin Then
                            If wIngresoGravado + wIngresoProyectado = 0 Then
                                depuro("IMP1").Total = 0
                            Else
                                depuro("IMP1").Total = ispt - anuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If wIngresoGravado + wIngresoProyectado = 0 Then
                                depuro("IMP1").Total = 0
                            Else
                                depuro("IMP1").Total = ispt / wDiasTotalesProy * wIngresoProyectado
                            End If
                        End If
                    End If
                End If

                'AWP CREDITO
                If depuro("CRED").Capturado Then
                    depuro("CRED").Total = depuro("CRED").Cap1
                Else
                    acredito = tablaCredito.CuotaFija
                    ' Credit is only prorated when the row's quota is positive; a zero quota goes
                    ' to the reversal branch below.
                    If acredito > 0 Then
                        If calpero.Categoria = "SEMANAL" Then
                            If calpero.IsMesFin Then
                                If wIngresoGravado + wIngresoProyectado = 0 Then
                                    depuro("CRED").Total = 0
                                Else
                                    depuro("CRED").Total = acredito - anuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If wIngresoGravado + wIngresoProyectado = 0 Then
                                    depuro("CRED").Total = 0
                                Else
                                    ' Same proration as IMP1: the credit still owed for the month,
                                    ' times wIngresoProyectado over wDiasTotalesProy.
                                    depuro("CRED").Total = (acredito - anuales("CRED").AcumuladoMensual) / wDiasTotalesProy * wIngresoProyectado
                                End If


                            End If
                        End If

                        If calpero.Categoria = "QUINCENAL" Then
                            If calpero.IsMesFin Then
                                If wIngresoGravado + wIngresoProyectado = 0 Then
                                    depuro("CRED").Total = 0
                                Else
                                    depuro("CRED").Total = acredito - anuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If wIngresoGravado + wIngresoProyectado = 0 Then
                                    depuro("CRED").Total = 0
                                Else
                                    ' As with IMP1 in this category, the full quota is prorated
                                    ' without subtracting the accumulated credit.
                                    depuro("CRED").Total = acredito / wDiasTotalesProy * wIngresoProyectado
                                End If
                            End If
                        End If
                    Else
                        ' With no quota, credit already given earlier in the month is reversed: an
                        ' accumulated 120 becomes a CRED total of -120.
                        depuro("CRED").Total = 0
                        If anuales("CRED").AcumuladoMensual > 0 Then
                            depuro("CRED").Total = anuales("CRED").AcumuladoMensual * -1
                        End If

                    End If

                End If
            Else
                ' Unlike d_51_ISPT_Proyecta, SUBS is not touched here.
                depuro("IMP1").Total = 0
                depuro("CRED").Total = 0
            End If

            'At end
            Saldo = depuro("IMP1").Total - depuro("CRED").Total

            ' A zero balance again leaves 51 and 51A unchanged.
            If Saldo > 0 Then
                depuro("51").Total = Saldo
                depuro("51A").Total = 0
            ElseIf Saldo < 0 Then
                depuro("51").Total = 0
                depuro("51A").Total = Saldo
            End If
            ' Before month end a non-zero 51A is cancelled, and CRED is set equal to IMP1 so the
            ' two net to zero. A negative balance therefore only reaches 51A on the month-end
            ' period.
            If calpero.IsMesFin = False And depuro("51A").Total <> 0 Then
                depuro("51").Total = 0
                depuro("51A").Total = 0
                depuro("CRED").Total = depuro("IMP1").Total
            End If
            If calpero.IsMesFin = True And depuro("51A").Total < 0 Then
                ' Scales the month-end negative balance by the accumulated DVIG and SEPD plus the
                ' current projection, over the month's days. Example: -100 with wDiasMes 28, 14
                ' accumulated, 0 and 7 gives -100 / 28 * 21 = -75.
                depuro("51A").Total = depuro("51A").Total / wDiasMes * (anuales("DVIG").AcumuladoMensual + anuales("SEPD").AcumuladoMensual + wIngresoProyectado)
            End If


            ' Same capture rules as in d_51_ISPT_Proyecta: a captured 51 zeroes 51A, and 51A is
            ' checked last, so it wins.
            If depuro("51").Capturado Then
                If depuro("51").Cap1 <> 0 Then
                    depuro("51").Total = depuro("51").Cap1
                ElseIf depuro("51").Cap2 <> 0 Then
                    depuro("51").Total = depuro("51").Cap2
                ElseIf depuro("51").Cap3 <> 0 Then
                    depuro("51").Total = depuro("51").Cap3
                End If
                depuro("51A").Total = 0
            End If

            If depuro("51A").Capturado Then
                If depuro("51A").Cap1 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap1
                ElseIf depuro("51A").Cap2 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap2
                ElseIf depuro("51A").Cap3 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap3
                End If
                depuro("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & port.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Scales the period income to a month using paid days, computes tax, subsidy and credit on
    ''' that monthly figure, and scales each back to the paid days. Example: PGR1 1500 over 15 days
    ''' gives a base of 1500 / 15 * 30.4166 = 3041.66, and each monthly amount is multiplied by 15 /
    ''' 30.4166.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ingresoGravado_BaseCalcu As Double
        Dim depuro As CLS_COLLECTION_CONCEPTOS
        Dim cuotafija As Double
        Dim subsidio As Double
        Dim acredito As Double
        Dim Saldo As Double
        Dim tablaIsptNormal As CLS_TABLAS_IMPUESTOS
        Dim tablaSubsidio As CLS_TABLAS_IMPUESTOS
        Dim tablaCredito As CLS_TABLAS_IMPUESTOS
        Dim calpero As CLS_PERIODO
        Dim Dias As Double
        Dim limiteInferior As Double
        Dim factor As Double
        Dim port As CLS_TRABAJADORc
        Dim DiasNominasAfectadas As Double
        Dim ImprSinSS As Double
        Try
            port = mTRABAJADOR
            depuro = mCONCEPTOS
            calpero = mPERIODO

            Dias = gPARAMS02.DiasProyecta
            ' Dias ends at a fixed 30.4166, which every month-to-days conversion below uses.
            Dias = 30.4166
            ' Paid days are DNOM plus DPEND.
            DiasNominasAfectadas = (depuro("DNOM").Total + depuro("DPEND").Total)
            ' With no paid days the income is taken as a whole month.
            If DiasNominasAfectadas = 0 Then
                DiasNominasAfectadas = Dias
            End If
            ingresoGravado_BaseCalcu = depuro("PGR1").Total / DiasNominasAfectadas * Dias
            ' The first non-zero of Cap1, Cap2 and Cap3 replaces PGR1 and the base, without
            ' checking Capturado.
            If depuro("PGR1").Cap1 <> 0 Then
                depuro("PGR1").Total = depuro("PGR1").Cap1
                ingresoGravado_BaseCalcu = depuro("PGR1").Total / DiasNominasAfectadas * Dias
            Else
                If depuro("PGR1").Cap2 <> 0 Then
                    depuro("PGR1").Total = depuro("PGR1").Cap2
                    ingresoGravado_BaseCalcu = depuro("PGR1").Total / DiasNominasAfectadas * Dias
                Else
                    If depuro("PGR1").Cap3 <> 0 Then
                        depuro("PGR1").Total = depuro("PGR1").Cap3
                        ingresoGravado_BaseCalcu = depuro("PGR1").Total / DiasNominasAfectadas * Dias
                    End If
                End If
            End If

            'Del ingreso gravado por mes

            tablaIsptNormal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingresoGravado_BaseCalcu)
            tablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingresoGravado_BaseCalcu)
            tablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingresoGravado_BaseCalcu)

            limiteInferior = tablaIsptNormal.LimiteInferior
            cuotafija = tablaIsptNormal.CuotaFija
            factor = tablaIsptNormal.Excedente / 100
            Dim ispt As Double = (ingresoGravado_BaseCalcu - limiteInferior) * factor + cuotafija
            ' The monthly tax is brought back to the paid days.
            depuro("IMP1").Total = ispt / Dias * DiasNominasAfectadas

            ' For IMP1 the override does require Capturado; the first non-zero capture wins, and
            ' all zero keeps the computed value.
            If depuro("IMP1").Capturado Then
                If depuro("IMP1").Cap1 <> 0 Then
                    depuro("IMP1").Total = depuro("IMP1").Cap1
                Else
                    If depuro("IMP1").Cap2 <> 0 Then
                        depuro("IMP1").Total = depuro("IMP1").Cap2
                    Else
                        If depuro("IMP1").Cap3 <> 0 Then
                            depuro("IMP1").Total = depuro("IMP1").Cap3
                        End If
                    End If
                End If
            End If


            'SUBS
            limiteInferior = tablaSubsidio.LimiteInferior
            ' The subsidy uses the 114 row's limit and quota. Its excess term is multiplied by
            ' both the 113 rate ("factor") and the 114 rate.
            subsidio = tablaSubsidio.CuotaFija
            Dim excedentePor As Double = tablaSubsidio.Excedente / 100
            'Poner el subsidio_sueldo diario al del mes
            ImprSinSS = ((ingresoGravado_BaseCalcu - limiteInferior) * factor * excedentePor + subsidio) * gPARAMS02.FactorSubcidio
            ' SUBS takes the FactorSubcidio share of the full amount and SUBN takes the rest, so
            ' together they equal the full amount at the paid days. With a full amount of 200 and
            ' a factor of 0.75, that is 150 and 50 before the conversion.
            depuro("SUBS").Total = ImprSinSS / Dias * DiasNominasAfectadas
            depuro("SUBN").Total = ((ingresoGravado_BaseCalcu - limiteInferior) * factor * excedentePor + subsidio - ImprSinSS) / Dias * DiasNominasAfectadas

            'AWP CREDITO
            acredito = tablaCredito.CuotaFija
            ' Credit is the 115 row's quota converted to paid days.
            depuro("CRED").Total = acredito / Dias * DiasNominasAfectadas

            ' As with PGR1, a non-zero capture overrides without checking Capturado.
            If depuro("CRED").Cap1 <> 0 Then
                depuro("CRED").Total = depuro("CRED").Cap1
            Else
                If depuro("CRED").Cap2 <> 0 Then
                    depuro("CRED").Total = depuro("CRED").Cap2
                Else
                    If depuro("CRED").Cap3 <> 0 Then
                        depuro("CRED").Total = depuro("CRED").Cap3
                    End If
                End If
            End If

            ' Here the balance subtracts both subsidy and credit from the tax.
            Saldo = depuro("IMP1").Total - (depuro("SUBS").Total + depuro("CRED").Total)

            ' Unlike the projecting methods, a zero balance takes the else branch and sets both 51
            ' and 51A to zero.
            If Saldo > 0 Then
                depuro("51").Total = Saldo
                depuro("51A").Total = 0
            Else
                depuro("51").Total = 0
                depuro("51A").Total = Saldo
            End If

            ' The 51 override needs Capturado, while the 51A override below does not. Neither
            ' zeroes the other, so both can end non-zero.
            If depuro("51").Capturado Then
                If depuro("51").Cap1 <> 0 Then
                    depuro("51").Total = depuro("51").Cap1
                Else
                    If depuro("51").Cap2 <> 0 Then
                        depuro("51").Total = depuro("51").Cap2
                    Else
                        If depuro("51").Cap3 <> 0 Then
                            depuro("51").Total = depuro("51").Cap3
                        End If
                    End If
                End If
            End If

            If depuro("51A").Cap1 <> 0 Then
                depuro("51A").Total = depuro("51A").Cap1
            Else
                If depuro("51A").Cap2 <> 0 Then
                    depuro("51A").Total = depuro("51A").Cap2
                Else
                    If depuro("51A").Cap3 <> 0 Then
                        depuro("51A").Total = depuro("51A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            ' Reports the error with the worker key and keeps earlier totals.
            MessageBox.Show("d_51_ISPT_SA_ (" & port.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For each of concepts 30, 21 and 29 marked Reglamento 86, the tax on the taxable amount is
    ''' found by marginal rate. The code compares the tax on a 30-day salary with the tax on that
    ''' salary plus the amount's 30/365 share, divides the difference by the share and applies the
    ''' resulting factor to the whole amount. The three results are summed into 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SueldoMedio As Double
        Dim Grav30 As Double

        Dim WIsptSGExento15 As Double
        Dim wDif As Double
        Dim wFactor As Double

        Dim DiasAjuste As Integer
        Dim ImpGrav30 As Double
        Dim ImpGrav21 As Double
        Dim ImpGrav29 As Double

        Dim Tabla113Mensual As New CLS_IMPUESTOS()
        Dim isptTablaAnual113 As New CLS_IMPUESTOS()
        Dim isptTablaAnual113agtando As New CLS_IMPUESTOS()

        Dim diferenciaProporcional As Double
        Dim diferenciaSinProporcional As Double


        Try
            'Step One: Sueldo MEnsual
            Dim depuro As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ImpGrav30 = 0
            ImpGrav21 = 0
            ImpGrav29 = 0
            DiasAjuste = 30
            ' Example: SueldoDiario 300 gives SueldoMedio 9000.
            SueldoMedio = mTRABAJADOR.SueldoDiario * DiasAjuste
            Tabla113Mensual.CalculoReglamento113_(SueldoMedio)
            '30 A 86
            If depuro("30").Reglamento = 86 Then
                ' A captured 51B is used as is. Otherwise a captured 51D is used only when its
                ' Cap3 is 1, and any other Cap3 leaves the amount at 0. Only with neither captured
                ' is the tax calculated.
                If depuro("51B").Capturado Then
                    ImpGrav30 = depuro("51B").Cap1
                Else
                    If depuro("51D").Capturado Then
                        If depuro("51D").Cap3 = 1 Then
                            ImpGrav30 = depuro("51D").Cap1
                        End If
                    Else
                        Grav30 = depuro("30").Total - depuro("EX30").Total
                        ' Example: Grav30 3650 gives 3650 / 365 * 30 = 300. If the tax on 9300
                        ' minus the tax on 9000 is 30, the factor is 0.1 and ImpGrav30 is 365.
                        diferenciaProporcional = Grav30 / 365 * DiasAjuste
                        'Sueldo+Diferenncia
                        diferenciaSinProporcional = SueldoMedio + diferenciaProporcional
                        isptTablaAnual113.CalculoReglamento113_(diferenciaSinProporcional)
                        wDif = isptTablaAnual113.ISPT - Tabla113Mensual.ISPT
                        ' A zero share would divide by zero, so the amount is set to 0 instead.
                        If diferenciaProporcional <> 0 Then
                            wFactor = wDif / diferenciaProporcional
                            'Las diferencas grabable e impuesto
                            ImpGrav30 = Grav30 * wFactor
                        Else
                            ImpGrav30 = 0
                        End If
                    End If
                End If
            Else
                ImpGrav30 = 0
            End If



            '21 A 86
            If depuro("21").Reglamento = 86 Then
                ' Concept 21 subtracts EX21, just as concept 30 subtracts EX30.
                WIsptSGExento15 = depuro("21").Total - depuro("EX21").Total
                diferenciaProporcional = WIsptSGExento15 / 365 * DiasAjuste
                'Sueldo+Diferenncia
                diferenciaSinProporcional = SueldoMedio + diferenciaProporcional
                isptTablaAnual113agtando.CalculoReglamento113_(diferenciaSinProporcional)
                wDif = isptTablaAnual113agtando.ISPT - Tabla113Mensual.ISPT
                If diferenciaProporcional <> 0 Then
                    wFactor = wDif / diferenciaProporcional
                    'Las diferencas grabable e impuesto
                    ImpGrav21 = WIsptSGExento15 * wFactor
                Else
                    ImpGrav21 = 0
                End If
            Else
                ImpGrav21 = 0
            End If

            '29 A 86
            If depuro("29").Reglamento = 86 Then
                ' Concept 29 uses its whole total, with no exempt part subtracted.
                WIsptSGExento15 = depuro("29").Total
                diferenciaProporcional = WIsptSGExento15 / 365 * DiasAjuste
                diferenciaSinProporcional = SueldoMedio + diferenciaProporcional
                isptTablaAnual113agtando.CalculoReglamento113_(diferenciaSinProporcional)
                wDif = isptTablaAnual113agtando.ISPT - Tabla113Mensual.ISPT
                If diferenciaProporcional <> 0 Then
                    wFactor = wDif / diferenciaProporcional
                    'Las diferencas grabable e impuesto
                    ImpGrav29 = WIsptSGExento15 * wFactor
                Else
                    ImpGrav29 = 0
                End If
            Else
                ImpGrav29 = 0
            End If

            ' A captured 51B replaces the sum. Otherwise the sum is clamped so 51B is never
            ' negative.
            If depuro("51B").Capturado Then
                depuro("51B").Total = depuro("51B").Cap1
            Else
                depuro("51B").Total = ImpGrav30 + ImpGrav21 + ImpGrav29
                If depuro("51B").Total < 0 Then
                    depuro("51B").Total = 0
                End If
            End If

            ' In a period that is IsEspecial but not IsEspecial2, the regular tax concepts are
            ' cleared, which leaves 51B as the only computed withholding here.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                depuro("51A").Total = 0
                depuro("51").Total = 0
                depuro("IMP1").Total = 0
                depuro("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51C takes the first non-zero of Cap1 to Cap3, or 0, and returns immediately.
    ''' Otherwise an effective rate, the tax on a monthly salary divided by that salary, is applied
    ''' to PGR3.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim sueldoMensual As Double
        Dim dias As Integer
        Dim ImporteP51C As Double = 0
        Dim IMPORTE As Double
        Dim BaseP51C As Double
        Dim CONCEPTO As CLS_CONCEPTO
        Dim IMPUESTO As New CLS_IMPUESTOS

        Try
            CONCEPTO = mCONCEPTOS.Item("51C")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    If CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    Else
                        If CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                End If
                Exit Function
            End If
            'SI NO ESTA CAPTURADO EN EL TRABAJADOR.. se Calcula
            dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            sueldoMensual = mTRABAJADOR.SueldoDiario * dias
            IMPUESTO.CalculoReglamento113_(sueldoMensual)
            ImporteP51C = IMPUESTO.ISPT / sueldoMensual

            BaseP51C = mCONCEPTOS("PGR3").Total
            IMPORTE = BaseP51C * ImporteP51C
            CONCEPTO.Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' Only a captured 51D is set: Cap3 zero takes Cap1, and any other Cap3 gives a fixed
            ' 0.01. REGLAMENTO_86 reads the same Cap3, treating 1 as a signal to use Cap1.
            CONCEPTO = mCONCEPTOS.Item("51D")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap3 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim depuro As CLS_COLLECTION_CONCEPTOS

        Try
            depuro = mCONCEPTOS
            ' Takes the first non-zero of Cap1 to Cap3 without checking Capturado; if all are
            ' zero, the total is unchanged.
            If depuro("51B").Cap1 <> 0 Then
                depuro("51B").Total = depuro("51B").Cap1
            Else
                If depuro("51B").Cap2 <> 0 Then
                    depuro("51B").Total = depuro("51B").Cap2
                Else
                    If depuro("51B").Cap3 <> 0 Then
                        depuro("51B").Total = depuro("51B").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim saldo As Double
        Dim Sal As CLS_SALDOS
        Dim c As CLS_CONCEPTO
        Try
            ' A captured 51C takes Cap1, or 0 when Cap1 is zero. Otherwise the 51C balances are
            ' applied, and a missing balance collection changes nothing.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each Sal In mSALDOS
                        If Sal.ClaveConcepto = "51C" Then
                            ' Example: Saldo 500 with Descuento 200 adds 200 and leaves a balance
                            ' of 300. Saldo 150 with Descuento 200 adds the 150 and leaves 0.
                            saldo = Sal.Saldo - Sal.Descuento
                            c = mCONCEPTOS.Item("51C")
                            ' The amount is added to the existing total, so several matching
                            ' balances accumulate. The stored Saldo, however, is the one from the
                            ' last match.
                            c.Total += IIf(saldo > 0, Sal.Descuento, Sal.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(saldo > 0, saldo, 0)
                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim depuro As CLS_COLLECTION_CONCEPTOS

        Try
            depuro = mCONCEPTOS
            ' Same first-non-zero capture rule without checking Capturado; if all are zero, the
            ' total is unchanged.
            If depuro("51E").Cap1 <> 0 Then
                depuro("51E").Total = depuro("51E").Cap1
            Else
                If depuro("51E").Cap2 <> 0 Then
                    depuro("51E").Total = depuro("51E").Cap2
                Else
                    If depuro("51E").Cap3 <> 0 Then
                        depuro("51E").Total = depuro("51E").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim depuro As CLS_COLLECTION_CONCEPTOS
        Try
            depuro = mCONCEPTOS
            ' Only a captured 51B gets a total, from Cap1. Exento and Gravado are zeroed whether
            ' or not it is captured.
            If depuro("51B").Capturado Then
                depuro("51B").Total = depuro("51B").Cap1

            End If
            depuro("51B").Exento = 0
            depuro("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim depuro As CLS_COLLECTION_CONCEPTOS
        Try
            depuro = mCONCEPTOS
            ' Same pattern for 51C: the total comes from Cap1 only when captured, and the split is
            ' always cleared.
            If depuro("51C").Capturado Then
                depuro("51C").Total = depuro("51C").Cap1

            End If
            depuro("51C").Exento = 0
            depuro("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim depuro As CLS_COLLECTION_CONCEPTOS
        Try
            depuro = mCONCEPTOS
            ' Same pattern for 51D. Unlike d_51D_AjusteAnualIspt, Cap1 is used whatever Cap3
            ' holds.
            If depuro("51D").Capturado Then
                depuro("51D").Total = depuro("51D").Cap1
            End If
            depuro("51D").Exento = 0
            depuro("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
