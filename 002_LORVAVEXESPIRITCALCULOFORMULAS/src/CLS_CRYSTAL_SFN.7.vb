' Computes payroll concepts for one worker in one period: meal vouchers and their exempt part, a
' voucher complement, a disability subsidy, captured adjustments, the tax on profit-sharing and
' similar payments under Reglamento 86, and the period income tax. Each routine reads and writes
' entries of the shared concept collection, keyed by concept code, and takes accumulated figures
' (AcumuladoMensual) from the second collection it receives; none returns a value. Some routines
' add into the taxable bases PSGR and PGR1, which d_51_ISPT_ reads, so those amounts count in the
' tax only if those routines run before it. A captured value (Capturado, Cap1 to Cap3) usually
' replaces the computed one. Every exception is caught and shown in a message box, so later
' routines run on whatever was already written.
Imports Espirit.Constantes
Imports LORVAVEX.ESPIRIT.CONSTANTES_LOCALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.Formularios
Imports Espirit.ENUMERACIONES

Partial Public Class CLS_CRYSTAL_SFN : Implements I_FORMULARIO

#Region "Vales Despensa"

    ''' <summary>
    ''' Sets concept 45 (vouchers), its exempt part, and concepts 49 and EX49 from that exempt part,
    ''' then adds the taxable remainder to PSGR. A captured Cap1 is used as it stands. Otherwise the
    ''' amount depends on CategoriaFactor, ClaveCompania and TipoFactor.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO = mPERIODO
            mTrab = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Anterior As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim vl_aguinaldo As Double
            Dim ValesDespensa As Double
            Dim TotalDiasTrabajados As Double
            Dim TotalDiasTrabajadosAcumulado As Double
            Dim DiasTotales As Double
            Dim AguinaldoMaximoExento As Double
            Dim vl_ValeDespensaExento As Double
            Dim vl_SalarioExento As Double
            Dim vl_DiasDelMes As Integer
            Dim SalarioValeDespensa As Double
            Dim vl_Exento As Double

            TotalDiasTrabajados = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
            ' Subtracting (DAUS - DIASO) removes the absence days and adds the DIASO days back.
            ' For example, DVIG 15, DAUS 2 and DIASO 1 give 15 - (2 - 1) = 14.
            TotalDiasTrabajados -= Conceptos("DAUS").Total - Conceptos("DIASO").Total
            ' If the worker was hired inside the period, the count is replaced outright by the
            ' days from the hire date to the period end, with both ends counted. A hire on day 10
            ' of a period ending on day 15 gives 5 + 1 = 6, and absences are ignored.
            If mTrab.FechaIngreso >= Periodo.FechaInicial And mTrab.FechaIngreso <= Periodo.FechaFinal Then
                TotalDiasTrabajados = DateDiff(DateInterval.Day, mTrab.FechaIngreso, Periodo.FechaFinal) + 1
            End If

            TotalDiasTrabajadosAcumulado = Anterior("DVIG").AcumuladoMensual + Anterior("DVAC").AcumuladoMensual + Anterior("SEPD").AcumuladoMensual + Anterior("DPEND").AcumuladoMensual
            TotalDiasTrabajadosAcumulado -= Anterior("DAUS").AcumuladoMensual - Anterior("DIASO").AcumuladoMensual

            ' DiasTotales adds the accumulated days to this period's days. The month-end branches
            ' below prorate with it.
            DiasTotales = TotalDiasTrabajados + TotalDiasTrabajadosAcumulado
            ' The number of days in the month is taken from the month of the period start. The
            ' fixed monthly amounts below are divided by it.
            vl_DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' AplicaUma compares against the text "SI", but Exento_UMA on the next line is a
            ' Boolean. Each one chooses between the UMA daily value and the minimum wage.
            vl_aguinaldo = IIf(Conceptos("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vl_SalarioExento = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Caps the computed (non-captured) voucher amount at the chosen daily value times (15
            ' + DPEND days).
            AguinaldoMaximoExento = vl_aguinaldo * (15 + Conceptos("DPEND").Total)

            '045 vales de despensa
            'Propósito: Calcula los Vales de Despensa
            vl_ValeDespensaExento = vl_SalarioExento * 30
            ' The monthly exempt ceiling is the daily value times 30, less the exempt amount
            ' already accumulated in EX49, floored at zero. For example, 100 * 30 = 3000, less
            ' 1200 already exempt, leaves 1800.
            vl_ValeDespensaExento -= Anterior("EX49").AcumuladoMensual
            vl_ValeDespensaExento = IIf(vl_ValeDespensaExento <= 0, 0, vl_ValeDespensaExento)

            ValesDespensa = 0

            ' In the captured path, a Cap1 of zero gives zero vouchers. This path skips the
            ' AguinaldoMaximoExento cap that applies further down.
            If Conceptos("45").Capturado Then
                If Conceptos("45").Cap1 <> 0 Then
                    ValesDespensa = Conceptos("45").Cap1
                Else
                    ValesDespensa = 0
                End If
                If ValesDespensa > vl_ValeDespensaExento Then
                    vl_Exento = vl_ValeDespensaExento
                Else
                    vl_Exento = ValesDespensa
                End If
            Else
                ' Category "S" outside the five listed companies is paid SueldoDiario times days
                ' times the factor ValesDespensaSp. Each listed company has its own rule below. A
                ' listed company whose conditions are not met keeps 0.
                If mTrab.CategoriaFactor.Trim = "S" Then
                    If mTrab.ClaveCompania.Trim <> "009" And mTrab.ClaveCompania.Trim <> "012" And mTrab.ClaveCompania.Trim <> "002" And mTrab.ClaveCompania.Trim <> "003" And mTrab.ClaveCompania.Trim <> "006" Then
                        'se pagaba vales de despensa para todos los trabajdores
                        SalarioValeDespensa = gPARAMS02.ValesDespensaSp
                        ValesDespensa = mTrab.SueldoDiario * TotalDiasTrabajados * SalarioValeDespensa
                    Else
                        ' For company 009, the fixed monthly amount for the worker's TipoFactor is
                        ' prorated by days in the month. For example, 135 / 30 * 15 = 67.5 for a
                        ' 15-day count in a 30-day month.
                        If mTrab.ClaveCompania.Trim = "009" And mTrab.TipoFactor.Trim = "SPB" Then
                            'SOLO SE PAGA VALES DE DESPENSA PARA EL PERSONAL SINDICALIZADO
                            ValesDespensa = (135 / vl_DiasDelMes) * TotalDiasTrabajados
                        End If
                        If mTrab.ClaveCompania.Trim = "009" And mTrab.TipoFactor.Trim = "SNB" Then
                            'SOLO SE PAGA VALES DE DESPENSA PARA EL PERSONAL SINDICALIZADO
                            ValesDespensa = (350 / vl_DiasDelMes) * TotalDiasTrabajados
                        End If
                        If mTrab.ClaveCompania.Trim = "012" Then
                            ' For company 012, the monthly parameter is divided by the period's
                            ' days and multiplied by the days worked plus the DIASO days.
                            ValesDespensa = gPARAMS02.ValesDespensaSc / Periodo.Dias * (TotalDiasTrabajados + Conceptos("DIASO").Total)
                        End If
                        ' For company 006, the routine pays only at month end. The monthly amount
                        ' less what concept 45 already accumulated is prorated over DiasTotales,
                        ' and then the DIASO day counts of this and earlier periods are added as
                        ' they stand.
                        If mTrab.ClaveCompania.Trim = "006" And Periodo.IsMesFin() Then
                            Dim SalVales As Double
                            SalVales = 250 - Anterior("45").AcumuladoMensual
                            ValesDespensa = (SalVales / vl_DiasDelMes) * DiasTotales + (Conceptos("DIASO").Total + Anterior("DIASO").AcumuladoMensual)
                        End If
                        ' For company 002 at month end, the flat amounts depend on TipoFactor. SPA
                        ' needs at least 21 total days, while SNA needs more than 21.
                        If mTrab.ClaveCompania.Trim = "002" And Periodo.IsMesFin() And mTrab.TipoFactor.Trim = "SPA" And DiasTotales >= 21 Then
                            ValesDespensa = 440.0
                        End If
                        If mTrab.ClaveCompania.Trim = "002" And Periodo.IsMesFin() And mTrab.TipoFactor.Trim = "SNA" And DiasTotales > 21 Then
                            ValesDespensa = 470.0
                        End If
                        ' For company 003, the amount is paid only at month end and prorated over
                        ' the month's total days.
                        If mTrab.ClaveCompania.Trim = "003" And Periodo.IsMesFin() Then
                            ValesDespensa = (530 / vl_DiasDelMes) * DiasTotales
                        End If
                    End If
                Else
                    ' Outside category "S", every company except 009 is paid SueldoDiario times
                    ' (days + DIASO days) times ValesDespensaCp. Company 009 gets 8% of the daily
                    ' salary per day worked.
                    If mTrab.ClaveCompania.Trim <> "009" Then
                        'selse pagaba vales de despensa para todos los trabajdores
                        SalarioValeDespensa = gPARAMS02.ValesDespensaCp
                        ValesDespensa = mTrab.SueldoDiario * (TotalDiasTrabajados + Conceptos("DIASO").Total) * SalarioValeDespensa
                    Else
                        If mTrab.ClaveCompania.Trim = "009" Then
                            ValesDespensa = mTrab.SueldoDiario * 0.08 * TotalDiasTrabajados
                        End If
                    End If
                End If

                'se declara en el impreso SIN el excedente exento
                If ValesDespensa > AguinaldoMaximoExento Then ValesDespensa = AguinaldoMaximoExento

                ' The exempt part is the smaller of the amount and the remaining monthly ceiling.
                ' For example, with 2000 in vouchers and 1800 remaining, 1800 is exempt and 200 is
                ' taxable.
                If ValesDespensa > vl_ValeDespensaExento Then
                    vl_Exento = vl_ValeDespensaExento
                Else
                    vl_Exento = ValesDespensa
                End If
            End If
            ' Nothing is written unless the amount is positive, so a zero result leaves concepts
            ' 45, 49, EX49 and PSGR as they were. The excess over the exempt part is added to
            ' PSGR, so this routine must run only once per calculation.
            If ValesDespensa > 0 Then
                Conceptos("45").Total = ValesDespensa
                Conceptos("45").Exento = vl_Exento
                Conceptos("49").Total = vl_Exento
                Conceptos("EX49").Total = vl_Exento  '# Acumula para que como marque la captura
                Conceptos("PSGR").Total += (Conceptos("45").Total - Conceptos("45").Exento)
            End If
        Catch ex As Exception
            ' The message includes the worker's key, so the failing employee can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45A as a fully taxable amount. A captured Cap1 is prorated by days worked for
    ''' specific company and branch combinations. Otherwise the amount is 10% of salary for the days
    ''' worked, capped at the daily reference value times those days.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Anterior As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO

            ' The total is zeroed first, so in the captured path a company or branch that matches
            ' no rule below ends with 45A at 0.
            Conceptos("45A").Total = 0
            Trab.LoadKardexBasico()
            Dim DiasTrabajados As Double
            Dim DiasTrabajadosAnterior As Double
            Dim TotalDiasTrabajados As Double
            Dim vl_DiasDelMes As Double
            Dim vl_complemento As Double
            vl_DiasDelMes = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            DiasTrabajados = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
            DiasTrabajados = DiasTrabajados - Conceptos("DAUS").Total
            ' Unlike the voucher routine, this count subtracts DAUS and adds DIASO separately, so
            ' DVIG 15, DAUS 2 and DIASO 1 give 14.
            DiasTrabajados = DiasTrabajados + Conceptos("DIASO").Total

            DiasTrabajadosAnterior = Anterior("DVIG").AcumuladoMensual + Anterior("DVAC").AcumuladoMensual + Anterior("SEPD").AcumuladoMensual + Anterior("DPEND").AcumuladoMensual
            DiasTrabajadosAnterior = DiasTrabajadosAnterior - Anterior("DAUS").AcumuladoMensual
            DiasTrabajadosAnterior = DiasTrabajadosAnterior + Anterior("DIASO").AcumuladoMensual
            TotalDiasTrabajados = DiasTrabajados + DiasTrabajadosAnterior
            vl_complemento = IIf(Conceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The cap uses only this period's days, not the accumulated ones.
            Dim vl_TopeGravado15 As Double = vl_complemento * DiasTrabajados


            If Conceptos("45A").Capturado Then
                If Trab.ClaveCompania.Trim = "001" Or Trab.ClaveCompania.Trim = "004" Then
                    ' Category "C" prorates Cap1 over a fixed 30-day month, and the other
                    ' categories over the month's real length. For example, Cap1 600 over 15 days
                    ' gives 300 for "C", and 600 / 31 * 15 ≈ 290.32 in a 31-day month.
                    If Trab.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasTrabajados
                    Else
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / vl_DiasDelMes) * DiasTrabajados
                    End If
                End If
                If Trab.ClaveCompania.Trim = "005" And Trab.ClaveSucursal.Trim = "005" Then
                    If Trab.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasTrabajados
                    Else
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / vl_DiasDelMes) * DiasTrabajados
                    End If
                End If
                If Trab.ClaveCompania.Trim = "005" And Trab.ClaveSucursal.Trim = "012" Then
                    If Trab.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasTrabajados
                    Else
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / vl_DiasDelMes) * DiasTrabajados
                    End If
                End If
                If Trab.ClaveCompania.Trim = "002" Or Trab.ClaveCompania.Trim = "003" Then
                    If Trab.CategoriaFactor.Trim = "C" Then
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / 30) * DiasTrabajados
                    Else
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / vl_DiasDelMes) * DiasTrabajados
                    End If
                End If
                ' Company 006 gets the complement only for category "S". For other categories, 45A
                ' stays at 0.
                If Trab.ClaveCompania.Trim = "006" Then
                    If Trab.CategoriaFactor.Trim = "S" Then
                        Conceptos("45A").Total = (Conceptos("45A").Cap1 / vl_DiasDelMes) * DiasTrabajados
                    End If
                End If
            Else
                ' For example, a salary of 500 over 15 days gives 7500 * 0.1 = 750. With a daily
                ' value of 100, the cap is 1500, so 750 stands.
                Conceptos("45A").Total = (Trab.SueldoDiario * DiasTrabajados) * 0.1
                If Conceptos("45A").Total > vl_TopeGravado15 Then
                    Conceptos("45A").Total = vl_TopeGravado15
                End If
            End If
            ' The routine does not add 45A into PGR1 or PSGR.
            Conceptos("45A").Exento = 0
            Conceptos("45A").Gravado = Conceptos("45A").Total - Conceptos("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Concept 46 is calculated only when the Subsidio_Incap parameter is nonzero. The first
    ''' nonzero capture wins: Cap1 counts days paid at 40% of the daily salary, Cap2 counts days
    ''' paid at the full daily salary, and Cap3 is a fixed amount. For example, a salary of 400 with
    ''' Cap1 3 gives 400 * 0.4 * 3 = 480.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Propósito calcula el subsidio por incapacidad
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                If Conceptos("46").Cap1 <> 0 Then
                    Conceptos("46").Total = (Trab.SueldoDiario * 0.4) * Conceptos("46").Cap1
                ElseIf Conceptos("46").Cap2 <> 0 Then
                    Conceptos("46").Total = Trab.SueldoDiario * Conceptos("46").Cap2
                ElseIf Conceptos("46").Cap3 <> 0 Then
                    Conceptos("46").Total = Conceptos("46").Cap3
                End If

                ' A parameter value of 1 makes the whole amount taxable, and 2 makes it exempt.
                ' Any other nonzero value leaves Exento and Gravado untouched.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    Conceptos("46").Exento = 0
                    Conceptos("46").Gravado = Conceptos("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    Conceptos("46").Exento = Conceptos("46").Total
                    Conceptos("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture among Cap1, Cap2 and Cap3 becomes the total of concept 50, which
    ''' is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Propósito calcula el ajuste por sueldo negativo
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("50").Cap1 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap1
            ElseIf Conceptos("50").Cap2 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap2
            ElseIf Conceptos("50").Cap3 <> 0 Then
                Conceptos("50").Total = Conceptos("50").Cap3
            End If
            ' The total is added to PGR1 even when no capture was set, in which case whatever
            ' total concept 50 already held is added. Running this routine twice would count the
            ' amount twice.
            Conceptos("PGR1").Total += Conceptos("50").Total

            Conceptos("50").Exento = 0
            Conceptos("50").Gravado = Conceptos("50").Total - Conceptos("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    '--------REMBOLSO INFONAVIT--------


    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Follows the same capture order and PGR1 accumulation for concept 56B as the concept 50
        ' adjustment does.
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("56B").Cap1 <> 0 Then
                Conceptos("56B").Total = Conceptos("56B").Cap1
            ElseIf Conceptos("56B").Cap2 <> 0 Then
                Conceptos("56B").Total = Conceptos("56B").Cap2
            ElseIf Conceptos("56B").Cap3 <> 0 Then
                Conceptos("56B").Total = Conceptos("56B").Cap3
            End If
            Conceptos("PGR1").Total += Conceptos("56B").Total

            Conceptos("56B").Exento = 0
            Conceptos("56B").Gravado = Conceptos("56B").Total - Conceptos("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured concept sets the total, from Cap1. Otherwise the existing total is
            ' kept.
            If Conceptos("890Z").Capturado = True Then
                Conceptos("890Z").Total = Conceptos("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured concept sets the total, from Cap1. Otherwise the existing total is
            ' kept.
            If Conceptos("590Z").Capturado = True Then
                Conceptos("590Z").Total = Conceptos("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the withholding on concepts 08A, 31 and 31A when each one is flagged Reglamento 86,
    ''' and writes the sum to 51B. A captured 51B takes Cap1 instead.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Isr1 As New CLS_IMPUESTOS
        Dim Isr2 As New CLS_IMPUESTOS
        Dim IsrPtu As New CLS_IMPUESTOS
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMensuales As Integer
            DiasMensuales = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim MensualMas30 As Double
            MensualMas30 = mTRABAJADOR.SueldoDiario * 30
            Dim ImpuestoAnterior As Double = 0
            Dim ImpuestoPTU As Double = 0
            Dim DiasTrabajado As Double
            Dim MensualTotal As Double
            Dim TotalPtu As Double
            Dim IsptPtu As Double
            Dim TasaIsrDiaria As Double
            'Propósito Regalmento 86 de la LISR para el calculo del A.N. Y PTU
            'CALCULA EL IMPUESTO DEBIDO A LA LISR
            Isr1.CalculoReglamento113SinSubsEmp_(MensualMas30)
            If mCONCEPTOS("51B").Capturado = True Then
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
            Else
                If (mCONCEPTOS("08A").Reglamento = 86) Then
                    TotalPtu = mCONCEPTOS("08A").Total
                    ' DiasTrabajado holds an amount here: the payment divided by 365 and
                    ' multiplied by 30.4, its monthly share. The extra tax from adding that share,
                    ' divided by the share, gives a rate that is applied to the whole payment. For
                    ' example, 3650 gives a share of 304. If the tax rises by 30.4, the rate is
                    ' 0.1 and the tax is 365.
                    DiasTrabajado = (TotalPtu / 365) * 30.4
                    MensualTotal = MensualMas30 + DiasTrabajado
                    Isr2.CalculoReglamento113SinSubsEmp_(MensualTotal)
                    IsptPtu = Isr2.ISPT - Isr1.ISPT
                    If DiasTrabajado <> 0 Then
                        TasaIsrDiaria = IsptPtu / DiasTrabajado
                        ImpuestoPTU = TotalPtu * TasaIsrDiaria
                    Else
                        ImpuestoPTU = 0
                    End If
                Else
                    ImpuestoPTU = 0
                End If
                If (mCONCEPTOS("31").Reglamento = 86) Then
                    ' For concept 31, only the part above its exempt amount EX31 is taxed.
                    TotalPtu = mCONCEPTOS("31").Total - Conceptos("EX31").Total
                    DiasTrabajado = (TotalPtu / 365) * 30.4
                    MensualTotal = MensualMas30 + DiasTrabajado
                    Isr2.CalculoReglamento113SinSubsEmp_(MensualTotal)
                    IsptPtu = Isr2.ISPT - Isr1.ISPT
                    If DiasTrabajado <> 0 Then
                        TasaIsrDiaria = IsptPtu / DiasTrabajado
                        ImpuestoAnterior += TotalPtu * TasaIsrDiaria
                    Else
                        ImpuestoAnterior += 0
                    End If
                Else
                    ImpuestoAnterior += 0
                End If
                If (mCONCEPTOS("31A").Reglamento = 86) Then
                    TotalPtu = mCONCEPTOS("31A").Total
                    DiasTrabajado = (TotalPtu / 365) * 30.4
                    MensualTotal = MensualMas30 + DiasTrabajado
                    Isr2.CalculoReglamento113SinSubsEmp_(MensualTotal)
                    IsptPtu = Isr2.ISPT - Isr1.ISPT
                    If DiasTrabajado <> 0 Then
                        TasaIsrDiaria = IsptPtu / DiasTrabajado
                        ImpuestoAnterior += TotalPtu * TasaIsrDiaria
                    Else
                        ImpuestoAnterior += 0
                    End If
                Else
                    ImpuestoAnterior += 0
                End If
                ' The taxes of the three payments are summed, and a negative sum is floored at
                ' zero.
                mCONCEPTOS("51B").Total = CDbl(ImpuestoAnterior) + CDbl(ImpuestoPTU)
                If mCONCEPTOS("51B").Total < 0 Then mCONCEPTOS("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole income tax calculation to CalculaISRNominaSegunTabla. Being Overridable,
    ''' it lets a derived formula class replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Propósito Calcula Impuesto Sobre la Renta Segun Calculo Ambas Tablas ;Impuestos113 114 y Si es fin de mes toma la931
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the period income tax IMP1 and the credit CRED from the tax tables, and splits
    ''' their difference into 51 (tax) or 51A (negative credit). At month end, the routine can move
    ''' a negative tax into refund concept 800 or zero it out. Captured values of PGR1, IMP1, CRED,
    ''' 51 and 51A override the computed ones.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Propósito Calcula Impuesto Sobre la Renta Segun Calculo
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Anterior As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim LimInfe As Double
            Dim CuotaFija As Double
            Dim TasaSobreExcedente As Double
            Dim BaseGravable As Double
            Dim Impuesto As Double
            Dim Credito As Double
            Dim Isr As Double
            Dim TotalDiasTrabajados As Double
            Dim TotalDiasTrabajadosAnterior As Double
            Dim DiasTotales As Double

            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            ' The days used for tax include DIASC and subtract DAUS. Both this period's days and
            ' the accumulated days are counted.
            TotalDiasTrabajados = Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("DIASC").Total
            TotalDiasTrabajados -= Conceptos("DAUS").Total

            TotalDiasTrabajadosAnterior = Anterior("DVIG").AcumuladoMensual + Anterior("SEPD").AcumuladoMensual + Anterior("DPEND").AcumuladoMensual + Anterior("DVAC").AcumuladoMensual + Anterior("DIASC").AcumuladoMensual
            TotalDiasTrabajadosAnterior -= Anterior("DAUS").AcumuladoMensual

            DiasTotales = TotalDiasTrabajados + TotalDiasTrabajadosAnterior
            ' With no positive taxable income in PGR1 plus PSGR, IMP1, SUBS and CRED are zeroed,
            ' and 51 and 51A become 0.
            If (Conceptos("PGR1").Total + Conceptos("PSGR").Total) > 0.0 Then
                'Calcula el Impuesto Sobre la Renta del Mes
                If Periodo.IsMesFin() Then
                    ' At month end, the base is the month's full taxable income: accumulated plus
                    ' current PGR1 and PSGR. Before month end, that income is projected to
                    ' DiasProyecta days. For example, 7500 over 15 days projected to 30.4 gives
                    ' 15200. With no days worked in this period, the base is 0.
                    BaseGravable = IIf(TotalDiasTrabajados > 0, Anterior("PGR1").AcumuladoMensual + Conceptos("PGR1").Total + Anterior("PSGR").AcumuladoMensual + Conceptos("PSGR").Total, 0)
                Else
                    BaseGravable = IIf(TotalDiasTrabajados > 0, ((Anterior("PGR1").AcumuladoMensual + Conceptos("PGR1").Total + Anterior("PSGR").AcumuladoMensual + Conceptos("PSGR").Total) / DiasTotales) * DiasProyecta, 0)
                End If

                ' A captured PGR1 replaces both the total and the base directly, with no
                ' projection applied.
                If Conceptos("PGR1").Cap1 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                    BaseGravable = Conceptos("PGR1").Total
                ElseIf Conceptos("PGR1").Cap2 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                    BaseGravable = Conceptos("PGR1").Total
                ElseIf Conceptos("PGR1").Cap3 <> 0 Then
                    Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                    BaseGravable = Conceptos("PGR1").Total
                End If

                Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
                Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
                Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)
                LimInfe = TablaImpuestos113.LimiteInferior
                CuotaFija = TablaImpuestos113.CuotaFija
                TasaSobreExcedente = TablaImpuestos113.Excedente / 100 'Tasa sobre Excedente
                ' Tax is the fixed fee plus the rate on the excess over the lower limit. For
                ' example, base 15200, limit 10000, rate 20% and fee 1000 give 2040.
                Impuesto = (BaseGravable - LimInfe) * TasaSobreExcedente + CuotaFija
                ' At month end, tax already accumulated in IMP1 is subtracted. Otherwise the
                ' projected tax is scaled back to this period's days, for example 2040 / 30.4 * 15
                ' ≈ 1006.58.
                If Periodo.IsMesFin Then
                    Impuesto -= Anterior("IMP1").AcumuladoMensual
                Else
                    Impuesto = Impuesto / DiasProyecta * TotalDiasTrabajados
                End If
                Conceptos("IMP1").Total = Impuesto
                If Conceptos("IMP1").Capturado Then Conceptos("IMP1").Total = Conceptos("IMP1").Cap1

                Conceptos("SUBS").Total = 0.0  'ELIMINA EL SUBSIDIO
                ' The credit is the fixed fee of table 115 for the same base. It is prorated by
                ' the period's days at month end (after subtracting the accumulated credit), and
                ' by DiasProyecta otherwise.
                Credito = TablaImpuestos115.CuotaFija

                If Periodo.IsMesFin Then
                    Credito = Credito - Anterior("CRED").AcumuladoMensual
                    Credito = Credito / Periodo.Dias * TotalDiasTrabajados
                Else
                    Credito = (Credito / DiasProyecta) * TotalDiasTrabajados
                End If
                Conceptos("CRED").Total = Credito
                If Conceptos("CRED").Capturado Then Conceptos("CRED").Total = Conceptos("CRED").Cap1
            Else
                Conceptos("IMP1").Total = 0.0
                Conceptos("SUBS").Total = 0.0
                Conceptos("CRED").Total = 0.0
            End If

            'Aplica el Credito al Impuesto
            Isr = Conceptos("IMP1").Total - Conceptos("CRED").Total

            ' A positive result goes to 51 as tax, and a negative one to 51A as a negative credit.
            ' A result of exactly zero sets both to zero.
            If Isr > 0 Then
                Conceptos("51").Total = Isr
                Conceptos("51A").Total = 0.0
                GoTo OMITE_ISRA
            Else
                Conceptos("51").Total = 0.0
                Conceptos("51A").Total = Isr
                GoTo OMITE_ISRA
            End If
OMITE_ISRA:
            ' The month-end adjustment runs only when perceptions are positive. DiasAplicaImss
            ' counts the month's days, current and accumulated, less absences and the absolute
            ' value of the incapacity days, because DINCAP may be stored as negative.
            If Periodo.IsMesFin And Conceptos("PERC").Total > 0 Then
                Dim DiasDelMesAplicaIMSS As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasAplicaImss As Double = 0.0

                DiasAplicaImss += Conceptos("DVIG").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total
                DiasAplicaImss -= Conceptos("DAUS").Total + IIf(Conceptos("DINCAP").Total < 0, Conceptos("DINCAP").Total * -1, Conceptos("DINCAP").Total)
                DiasAplicaImss += Anterior("DVIG").AcumuladoMensual + Anterior("SEPD").AcumuladoMensual + Anterior("DPEND").AcumuladoMensual + Anterior("DVAC").AcumuladoMensual
                DiasAplicaImss -= Anterior("DAUS").AcumuladoMensual + IIf(Anterior("DINCAP").AcumuladoMensual < 0, Anterior("DINCAP").AcumuladoMensual * -1, Anterior("DINCAP").AcumuladoMensual)

                ' With refunds enabled and a negative month tax, the negative IMP1 becomes a
                ' positive refund in 800. 51A then receives the credit prorated by DiasAplicaImss
                ' over the days in the month, as a negative value.
                If mTrab.Aplica_Dev_ISR = True And Conceptos("IMP1").Total < 0 Then
                    Conceptos("800").Total = Conceptos("IMP1").Total * -1
                    Conceptos("51").Total = 0.0
                    Conceptos("51A").Total = Conceptos("CRED").Total / DiasDelMesAplicaIMSS * DiasAplicaImss * -1
                    If Conceptos("PERC").Total <= 0 Then
                        Conceptos("IMP1").Total = 0.0
                        Conceptos("CRED").Total = 0.0
                        Conceptos("800").Total = 0.0
                    End If
                ElseIf mTrab.Aplica_Dev_ISR = False And Conceptos("IMP1").Total < 0 Then
                    Conceptos("IMP1").Total = 0.0
                    Conceptos("CRED").Total = 0.0
                    Conceptos("51").Total = 0.0
                    Conceptos("51A").Total = 0.0
                End If
            End If
            ' The captures are checked last. When both 51 and 51A are captured, 51A wins because
            ' its check runs second.
            If Conceptos("51").Capturado Then
                Conceptos("51").Total = Conceptos("51").Cap1
                Conceptos("51A").Total = 0.0
            End If
            If Conceptos("51A").Capturado Then
                Conceptos("51").Total = 0.0
                Conceptos("51A").Total = Conceptos("51A").Cap1
            End If
        Catch ex As Exception
            ' The message labels this routine d_51_ISR_ and includes the worker's key.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
