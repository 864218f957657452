' Computes payroll concepts for one employee and period by reading and writing entries of a
' concept collection keyed by code, such as "45" for the pantry-voucher amount, "46", "50", "56B",
' "51B", "IMP1", "CRED", "51" and "51A". Day counts (DVIG, DVAC, SEPD, DPEND, DAUS, DIASO, DIASC)
' come from the current-period collection and their month-to-date totals from the accumulated
' collection. Several methods add their amounts into the PGR1 entry, and the tax methods later
' read PGR1 as the taxable base, so the additions must run before any d_51 tax method. In every
' method a captured value (Capturado, Cap1 to Cap3) overrides the computed amount. Errors are
' shown in a message box and swallowed, so anything written before the failure stays in the
' collection.
Partial Public Class CLS_GALMETOR
       Implements I_FORMULARIO

       Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
           ' Declared outside the Try so the Catch handler can put the employee key in its
           ' message.
           Dim mdTRABAJADOR As CLS_TRABAJADORc = Nothing
           Try
               Dim mdPERIODO As CLS_PERIODO = mPERIODO
               mdTRABAJADOR = mTRABAJADOR
               Dim mdCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim mdMANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

               ' Payable days in this period: valid, vacation, SEPD and DPEND days. For example 15
               ' + 0 + 0 + 0 gives 15 before the adjustments below.
               Dim DiasPeriodoActual As Double = mdCONCEPTOS.ITEM("DVIG").Total + mdCONCEPTOS.ITEM("DVAC").Total + mdCONCEPTOS.ITEM("SEPD").Total + mdCONCEPTOS.ITEM("DPEND").Total
               ' Subtracting the difference removes DAUS days and adds back DIASO days, so with
               ' DAUS 2 and DIASO 1 the 15 days become 14.
               DiasPeriodoActual -= mdCONCEPTOS.ITEM("DAUS").Total - mdCONCEPTOS.ITEM("DIASO").Total
               If mdTRABAJADOR.FechaIngreso >= mdPERIODO.FechaInicial And mdTRABAJADOR.FechaIngreso <= mdPERIODO.FechaFinal Then
                   ' A hire date inside the period replaces the summed days with the calendar days
                   ' from hire to period end, inclusive: hired on the 10th with the period ending
                   ' on the 15th gives 6.
                   DiasPeriodoActual = DateDiff(DateInterval.Day, mdTRABAJADOR.FechaIngreso, mdPERIODO.FechaFinal) + 1
               End If

               ' The same day mix taken from the month-to-date accumulations of earlier periods,
               ' so DiasMes below covers the whole month so far.
               Dim DiasPeriodoAnterior As Double = mdMANUAL.ITEM("DVIG").AcumuladoMensual + mdMANUAL.ITEM("DVAC").AcumuladoMensual + mdMANUAL.ITEM("SEPD").AcumuladoMensual + mdMANUAL.ITEM("DPEND").AcumuladoMensual
               DiasPeriodoAnterior -= mdMANUAL.ITEM("DAUS").AcumuladoMensual - mdMANUAL.ITEM("DIASO").AcumuladoMensual
               Dim DiasMes As Double = DiasPeriodoActual + DiasPeriodoAnterior
               ' Holds the number of days in the calendar month of the period start (for example
               ' 31), not in the half-month, and is used to prorate the fixed monthly amounts
               ' below.
               Dim DiasQuincena As Integer = Date.DaysInMonth(Year(mdPERIODO.FechaInicial), Month(mdPERIODO.FechaInicial))
               ' Chooses the UMA daily value when the employee's Aplica_Uma flag is exactly "SI";
               ' any other value uses the minimum wage parameter.
               Dim SalarioBase As Double = IIf(mdTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               ' Ceiling for the voucher: the base times 15 plus the DPEND days. With a base of
               ' 100 and DPEND 2 the cap is 1700.
               Dim ImporteMaximo As Double = SalarioBase * (15 + mdCONCEPTOS.ITEM("DPEND").Total)
               Dim ImporteCalculado As Double = 0
               Dim PorcentajeSalario As Double
               ' A captured concept 45 wins over every formula. A capture with Cap1 of zero yields
               ' zero, not a computed amount.
               If mdCONCEPTOS.ITEM("45").Capturado Then
                   If mdCONCEPTOS.ITEM("45").Cap1 <> 0 Then
                       ImporteCalculado = mdCONCEPTOS.ITEM("45").Cap1
                   Else
                       ImporteCalculado = 0
                   End If
               Else
                   If mdTRABAJADOR.CategoriaFactor.Trim = "S" Then
                       ' Employees in category "S" whose company is none of the five listed keys
                       ' get a percentage of the daily wage for each payable day.
                       If mdTRABAJADOR.ClaveCompania.Trim <> "009" And mdTRABAJADOR.ClaveCompania.Trim <> "012" And mdTRABAJADOR.ClaveCompania.Trim <> "002" And mdTRABAJADOR.ClaveCompania.Trim <> "003" And mdTRABAJADOR.ClaveCompania.Trim <> "006" Then
                           PorcentajeSalario = gPARAMS02.ValesDespensaSp
                           ' For example a daily wage of 400, 15 days and a parameter of 0.1 give
                           ' 600.
                           ImporteCalculado = mdTRABAJADOR.SueldoDiario * DiasPeriodoActual * PorcentajeSalario
                       Else
                           If mdTRABAJADOR.ClaveCompania.Trim = "009" And mdTRABAJADOR.TipoFactor.Trim = "SPB" Then
                               ' Fixed monthly amount prorated by calendar days: 135 / 31 * 15
                               ' gives about 65.32.
                               ImporteCalculado = 135 / DiasQuincena * DiasPeriodoActual
                           End If
                           If mdTRABAJADOR.ClaveCompania.Trim = "009" And mdTRABAJADOR.TipoFactor.Trim = "SNB" Then
                               ImporteCalculado = 350 / DiasQuincena * DiasPeriodoActual
                           End If
                           If mdTRABAJADOR.ClaveCompania.Trim = "012" Then
                               ' Unlike the other company cases, this one divides by the period's
                               ' own Dias and counts DIASO days on top of the payable days.
                               ImporteCalculado = (gPARAMS02.ValesDespensaSc / mdPERIODO.Dias) * (DiasPeriodoActual + mdCONCEPTOS.ITEM("DIASO").Total)
                           End If

                           ' Applies only in the period that closes the month. In other periods
                           ' company 006 keeps zero.
                           If mdTRABAJADOR.ClaveCompania.Trim = "006" And mdPERIODO.IsMesFin Then
                               ' Only the part of the fixed 250 not yet paid this month, taken
                               ' from the month-to-date concept 45, is prorated over the month's
                               ' days.
                               Dim mdVALE_ As Double = 250 - mdMANUAL.ITEM("45").AcumuladoMensual
                               ImporteCalculado = (mdVALE_ / DiasQuincena) * DiasMes + (mdCONCEPTOS.ITEM("DIASO").Total + mdMANUAL.ITEM("DIASO").AcumuladoMensual)
                           End If

                           ' Month-end only. SPA qualifies with 21 or more days in the month,
                           ' while SNA on the next test needs more than 21. Fewer days leave zero.
                           If mdTRABAJADOR.ClaveCompania.Trim = "002" And mdPERIODO.IsMesFin And mdTRABAJADOR.TipoFactor.Trim = "SPA" And DiasMes >= 21 Then
                               ImporteCalculado = 440
                           End If

                           If mdTRABAJADOR.ClaveCompania.Trim = "002" And mdPERIODO.IsMesFin And mdTRABAJADOR.TipoFactor.Trim = "SNA" And DiasMes > 21 Then
                               ImporteCalculado = 470
                           End If


                           ' Month-end only: 530 prorated by the month's days so far. With 31
                           ' calendar days and DiasMes 31 the full 530 is paid.
                           If mdTRABAJADOR.ClaveCompania.Trim = "003" And mdPERIODO.IsMesFin Then
                               ImporteCalculado = (530 / DiasQuincena) * DiasMes
                           End If
                       End If

                   Else
                       ' Outside category "S", company 009 gets 8 percent of the daily wage per
                       ' payable day, and every other company gets the ValesDespensaCp share
                       ' including DIASO days.
                       If mdTRABAJADOR.ClaveCompania.Trim <> "009" Then
                           PorcentajeSalario = gPARAMS02.ValesDespensaCp
                           ImporteCalculado = mdTRABAJADOR.SueldoDiario * (DiasPeriodoActual + mdCONCEPTOS.ITEM("DIASO").Total) * PorcentajeSalario
                       ElseIf mdTRABAJADOR.ClaveCompania.Trim = "009" Then
                           ImporteCalculado = mdTRABAJADOR.SueldoDiario * 0.08 * DiasPeriodoActual
                       End If

                   End If
               End If

               ' The cap applies to captured and computed amounts alike.
               If ImporteCalculado > ImporteMaximo Then ImporteCalculado = ImporteMaximo
               mdCONCEPTOS.ITEM("45").Total = ImporteCalculado
               ' Because the total was already capped on the line above, this always takes the
               ' total. So concept 49 mirrors concept 45 and is wholly exempt, and the taxed part
               ' of 45 works out to zero.
               Dim mdCant As Double = IIf(mdCONCEPTOS.ITEM("45").Total <= ImporteMaximo, mdCONCEPTOS.ITEM("45").Total, ImporteMaximo)
               mdCONCEPTOS.ITEM("49").Total = mdCant
               mdCONCEPTOS.ITEM("49").Exento = mdCant
               mdCONCEPTOS.ITEM("45").Gravado = mdCONCEPTOS.ITEM("45").Total - mdCONCEPTOS.ITEM("49").Exento

           Catch EX As Exception
               MessageBox.Show("p_45_VALES_DESPENSA_ (" & mdTRABAJADOR.Clave.Trim & "): " & EX.Message)
           End Try

       End Function

       Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
           Try
               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim mdTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
               Dim mdANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
               Dim mdPERIODO As CLS_PERIODO = mPERIODO
               ' Reset first, so that unless concept 45A is captured its total stays zero on every
               ' run.
               mdCONPTOS.ITEM("45A").Total = 0
               mdTRABAJADOR.LoadKardexBasico()
               ' Holds the number of days in the month of the period start.
               Dim DiasQuincena As Double = Date.DaysInMonth(Year(mdPERIODO.FechaInicial), Month(mdPERIODO.FechaInicial))
               ' Payable days counted as in the voucher calculation, here written as explicit
               ' steps: subtract DAUS, then add DIASO.
               Dim DiasPeriodoActual As Double = mdCONPTOS.ITEM("DVIG").Total + mdCONPTOS.ITEM("DVAC").Total + mdCONPTOS.ITEM("SEPD").Total + mdCONPTOS.ITEM("DPEND").Total
               DiasPeriodoActual -= mdCONPTOS.ITEM("DAUS").Total
               DiasPeriodoActual += mdCONPTOS.ITEM("DIASO").Total
               Dim DiasPeriodoAnterior As Double = mdANUAL.ITEM("DVIG").AcumuladoMensual + mdANUAL.ITEM("DVAC").AcumuladoMensual + mdANUAL.ITEM("SEPD").AcumuladoMensual + mdANUAL.ITEM("DPEND").AcumuladoMensual
               DiasPeriodoAnterior -= mdANUAL.ITEM("DAUS").AcumuladoMensual
               DiasPeriodoAnterior += mdANUAL.ITEM("DIASO").AcumuladoMensual
               Dim DiasMes As Double = DiasPeriodoActual + DiasPeriodoAnterior
               Dim mdSMral As Double = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
               Dim ImporteCalculado As Double = mdSMral * DiasPeriodoActual
               ImporteCalculado = Math.Round(ImporteCalculado, 0)

               ' Only a capture sets the total, and then the whole of it is taxed because Exento
               ' is forced to zero.
               If mdCONPTOS.ITEM("45A").Capturado Then mdCONPTOS.ITEM("45A").Total = mdCONPTOS.ITEM("45A").Cap1
               mdCONPTOS.ITEM("45A").Exento = 0
               mdCONPTOS.ITEM("45A").Gravado = mdCONPTOS.ITEM("45A").Total - mdCONPTOS.ITEM("45A").Exento

           Catch EX As Exception
               MessageBox.Show("p_45A_ComplementoVales : " & EX.Message)
           End Try

       End Function

       Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try

               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim mdTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
               ' A zero parameter skips the concept entirely, leaving whatever 46 already holds.
               If gPARAMS02.Subsidio_Incap <> 0 Then

                   ' The first nonzero capture decides the method: Cap1 is days paid at 40 percent
                   ' of the daily wage (300 * 0.4 * 5 gives 600), Cap2 is days at the full wage,
                   ' and Cap3 is a direct amount. With all three at zero the previous total is
                   ' kept.
                   If mdCONPTOS.ITEM("46").Cap1 <> 0 Then
                       mdCONPTOS.ITEM("46").Total = mdTRABAJADOR.SueldoDiario * 0.4 * mdCONPTOS.ITEM("46").Cap1
                   ElseIf mdCONPTOS.ITEM("46").Cap2 <> 0 Then
                       mdCONPTOS.ITEM("46").Total = mdTRABAJADOR.SueldoDiario * mdCONPTOS.ITEM("46").Cap2
                   ElseIf mdCONPTOS.ITEM("46").Cap3 <> 0 Then
                       mdCONPTOS.ITEM("46").Total = mdCONPTOS.ITEM("46").Cap3
                   End If

                   ' A parameter value of 1 makes the whole amount taxed. Any other nonzero value
                   ' makes it wholly exempt.
                   mdCONPTOS.ITEM("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mdCONPTOS.ITEM("46").Total)
                   mdCONPTOS.ITEM("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mdCONPTOS.ITEM("46").Total, 0)
               End If

           Catch EX As Exception
               MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
           End Try

       End Function

       Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try

               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               ' The first nonzero of the three captures becomes the amount. If all are zero the
               ' previous total remains.
               If mdCONPTOS.ITEM("50").Cap1 <> 0 Then
                   mdCONPTOS.ITEM("50").Total = mdCONPTOS.ITEM("50").Cap1
               ElseIf mdCONPTOS.ITEM("50").Cap2 <> 0 Then
                   mdCONPTOS.ITEM("50").Total = mdCONPTOS.ITEM("50").Cap2
               ElseIf mdCONPTOS.ITEM("50").Cap3 <> 0 Then
                   mdCONPTOS.ITEM("50").Total = mdCONPTOS.ITEM("50").Cap3
               End If
               ' Adds to the taxable base that the tax methods read, so this must run before them.
               ' Running it twice in the same calculation adds the amount twice.
               mdCONPTOS.ITEM("PGR1").Total += mdCONPTOS.ITEM("50").Total
               mdCONPTOS.ITEM("50").Exento = 0
               mdCONPTOS.ITEM("50").Gravado = mdCONPTOS.ITEM("50").Total - mdCONPTOS.ITEM("50").Exento

           Catch EX As Exception
               MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message)
           End Try

       End Function

       Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
           Try

               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               ' Same capture priority as the net-salary adjustment: Cap1, then Cap2, then Cap3.
               If mdCONPTOS.ITEM("56B").Cap1 <> 0 Then
                   mdCONPTOS.ITEM("56B").Total = mdCONPTOS.ITEM("56B").Cap1
               ElseIf mdCONPTOS.ITEM("56B").Cap2 <> 0 Then
                   mdCONPTOS.ITEM("56B").Total = mdCONPTOS.ITEM("56B").Cap2
               ElseIf mdCONPTOS.ITEM("56B").Cap3 <> 0 Then
                   mdCONPTOS.ITEM("56B").Total = mdCONPTOS.ITEM("56B").Cap3
               End If
               ' Feeds PGR1 like the other taxed earnings. Exento is zero, so the whole amount is
               ' taxed.
               mdCONPTOS.ITEM("PGR1").Total += mdCONPTOS.ITEM("56B").Total
               mdCONPTOS.ITEM("56B").Exento = 0
               mdCONPTOS.ITEM("56B").Gravado = mdCONPTOS.ITEM("56B").Total - mdCONPTOS.ITEM("56B").Exento

           Catch EX As Exception
               MessageBox.Show("p_56B_RembolsoInfonavit : " & EX.Message)
           End Try

       End Function

#Region "[ Reglamento 86 PTU Cd Constitucion ]"

       Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try

               Dim mdConptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim DiasQuincena As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
               ' A 30-day monthly salary used as the base without the profit share.
               Dim mdSueldo As Double = mTRABAJADOR.SueldoDiario * 30
               Dim mdISPT_Total As Double = 0
               Dim mdISPT_Actual As Double = 0
               Dim mdR113_Sin_PTU_ISPT As New CLS_IMPUESTOS
               Dim mdR113_Mas_PTU_ISPT As New CLS_IMPUESTOS
               Dim mdR113_PTU As New CLS_IMPUESTOS
               Dim mdISPT_Relativo As Double
               Dim PTU As Double

               ' The tax on salary alone. Each profit-share amount below is measured as the extra
               ' tax it causes on top of this.
               mdR113_Sin_PTU_ISPT.CalculoReglamento113_(mdSueldo)

               ' A captured 51B replaces the whole calculation with Cap1.
               If mdConptos.ITEM("51B").Capturado = True Then
                   mdConptos.ITEM("51B").Total = mdConptos.ITEM("51B").Cap1
               Else
                   'PTU ANTERIOR
                   If mdConptos.ITEM("08A").Reglamento = 86 Then
                       PTU = mdConptos.ITEM("08A").Total
                       ' Spreads the annual amount into a monthly share: 3650 / 365 * 30.4 gives
                       ' 304.
                       Dim mdDiasPTU As Double = (PTU / 365) * 30.4
                       Dim mdSueldoConPTUTotal As Double = mdSueldo + mdDiasPTU
                       ' The same tax object is reused for each concept. Each call recomputes its
                       ' ISPT, so the result is read right after the call.
                       mdR113_Mas_PTU_ISPT.CalculoReglamento113_(mdSueldoConPTUTotal)
                       Dim mdISPTRelativo As Double = mdR113_Mas_PTU_ISPT.ISPT - mdR113_Sin_PTU_ISPT.ISPT
                       ' Guards the division when the concept's amount is zero.
                       If mdDiasPTU <> 0 Then
                           ' The effective rate on the added share. For example, if adding 304
                           ' raises the tax by 30.4, the rate is 0.1, and applied to the whole
                           ' 3650 it gives 365.
                           mdISPT_Relativo = (mdISPTRelativo / mdDiasPTU)
                           mdISPT_Actual = PTU * mdISPT_Relativo
                       Else
                           mdISPT_Actual = 0
                       End If

                   Else
                       mdISPT_Actual = 0
                   End If

                   If mdConptos.ITEM("31").Reglamento = 86 Then
                       ' For concept 31 only the part above EX31 is treated as taxable before
                       ' spreading.
                       PTU = mdConptos.ITEM("31").Total - mdConptos.ITEM("EX31").Total
                       Dim mdDiasPTU As Double = (PTU / 365) * 30.4
                       Dim mdSueldoConPTUTotal As Double = mdSueldo + mdDiasPTU
                       mdR113_Mas_PTU_ISPT.CalculoReglamento113_(mdSueldoConPTUTotal)
                       Dim mdISPTRelativo As Double = mdR113_Mas_PTU_ISPT.ISPT - mdR113_Sin_PTU_ISPT.ISPT
                       If mdDiasPTU <> 0 Then
                           mdISPT_Relativo = (mdISPTRelativo / mdDiasPTU)
                           mdISPT_Total += PTU * mdISPT_Relativo
                       Else
                           mdISPT_Total += 0
                       End If

                   Else
                       mdISPT_Total += 0
                   End If

                   If mdConptos.ITEM("31A").Reglamento = 86 Then
                       PTU = mdConptos.ITEM("31A").Total
                       Dim mdDiasPTU As Double = (PTU / 365) * 30.4
                       Dim mdSueldoConPTUTotal As Double = mdSueldo + mdDiasPTU
                       mdR113_Mas_PTU_ISPT.CalculoReglamento113_(mdSueldoConPTUTotal)
                       Dim mdISPTRelativo As Double = mdR113_Mas_PTU_ISPT.ISPT - mdR113_Sin_PTU_ISPT.ISPT
                       If mdDiasPTU <> 0 Then
                           mdISPT_Relativo = (mdISPTRelativo / mdDiasPTU)
                           mdISPT_Total += PTU * mdISPT_Relativo
                       Else
                           mdISPT_Total += 0
                       End If

                   Else
                       mdISPT_Total += 0
                   End If

                   ' Sums the extra tax from all three sources and floors the result at zero.
                   mdConptos.ITEM("51B").Total = mdISPT_Total + mdISPT_Actual
                   If mdConptos.ITEM("51B").Total < 0 Then mdConptos.ITEM("51B").Total = 0
               End If


           Catch EX As Exception
               MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & EX.Message)
           End Try

       End Function

#End Region


#Region "ISPT consulta DB"

       Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

           Dim mdTRABAJADOR As CLS_TRABAJADORc = Nothing
           Try
               mdTRABAJADOR = mTRABAJADOR

               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim mdPERIODO As CLS_PERIODO = mPERIODO
               ' The taxable base accumulated by the earnings methods. The tables are consulted
               ' only when it is positive, otherwise tax and subsidy stay zero.
               Dim mdPgr1 As Double = mdCONPTOS.ITEM("PGR1").Total
               Dim mdImpuesto_ As Double = 0
               Dim mdCredito_ As Double = 0
               If mdPgr1 > 0 Then
                   ' The table name comes from the period. Tax and subsidy are looked up for the
                   ' same base.
                   mdImpuesto_ = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mdPgr1)
                   mdCredito_ = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mdPgr1)
               End If


               If mdCONPTOS.ITEM("IMP1").Capturado = True Then
                   mdCONPTOS.ITEM("IMP1").Total = mdCONPTOS.ITEM("IMP1").Cap1
               Else
                   mdCONPTOS.ITEM("IMP1").Total = mdImpuesto_
               End If

               If mdCONPTOS.ITEM("CRED").Capturado = True Then
                   mdCONPTOS.ITEM("CRED").Total = mdCONPTOS.ITEM("CRED").Cap1
               Else
                   mdCONPTOS.ITEM("CRED").Total = mdCredito_
               End If

               ' Tax minus credit. A positive result goes to 51 as tax due, a negative one to 51A
               ' as a negative amount. At exactly zero neither concept is written and both keep
               ' prior values.
               Dim Resultado As Double = mdCONPTOS.ITEM("IMP1").Total - mdCONPTOS.ITEM("CRED").Total

               If Resultado > 0 Then
                   mdCONPTOS.ITEM("51").Total = Resultado
                   mdCONPTOS.ITEM("51A").Total = 0
               ElseIf Resultado < 0 Then
                   mdCONPTOS.ITEM("51").Total = 0
                   mdCONPTOS.ITEM("51A").Total = Resultado
               End If

               ' A captured 51 takes its first nonzero capture and clears 51A. With all captures
               ' zero, 51 keeps the table result.
               If mdCONPTOS.ITEM("51").Capturado = True Then
                   mdCONPTOS.ITEM("51A").Total = 0
                   If mdCONPTOS.ITEM("51").Cap1 <> 0 Then
                       mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap1
                   ElseIf mdCONPTOS.ITEM("51").Cap2 <> 0 Then
                       mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap2
                   ElseIf mdCONPTOS.ITEM("51").Cap3 <> 0 Then
                       mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap3
                   End If
               End If

               ' Runs after the 51 capture, so when both are captured 51A wins and 51 ends at
               ' zero.
               If mdCONPTOS.ITEM("51A").Capturado = True Then
                   mdCONPTOS.ITEM("51").Total = 0
                   If mdCONPTOS.ITEM("51A").Cap1 <> 0 Then
                       mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap1
                   ElseIf mdCONPTOS.ITEM("51A").Cap2 <> 0 Then
                       mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap2
                   ElseIf mdCONPTOS.ITEM("51A").Cap3 <> 0 Then
                       mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap3
                   End If
               End If

           Catch EX As Exception
               MessageBox.Show("d_51_ISPT_SegunTabla (" & mdTRABAJADOR.Clave.Trim & "): " & EX.Message)

           End Try
       End Function

       Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

           Dim mdTRABAJADOR As CLS_TRABAJADORc = Nothing
           Try
               mdTRABAJADOR = mTRABAJADOR

               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim mdPERIODO As CLS_PERIODO = mPERIODO
               Dim mdANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
               Dim dt As System.Data.DataTable

               ' Number of days the monthly tax is projected over, taken from global parameters.
               Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

               ' Unlike the voucher days, this count includes DIASC and does not add back DIASO.
               Dim DiasPeriodoActual As Double = mdCONPTOS.ITEM("DVIG").Total + mdCONPTOS.ITEM("SEPD").Total + mdCONPTOS.ITEM("DPEND").Total + mdCONPTOS.ITEM("DVAC").Total + mdCONPTOS.ITEM("DIASC").Total
               DiasPeriodoActual -= mdCONPTOS.ITEM("DAUS").Total

               Dim DiasPeriodoAnterior As Double = mdANUALES.ITEM("DVIG").AcumuladoMensual + mdANUALES.ITEM("SEPD").AcumuladoMensual + mdANUALES.ITEM("DPEND").AcumuladoMensual + mdANUALES.ITEM("DVAC").AcumuladoMensual + mdANUALES.ITEM("DIASC").AcumuladoMensual
               DiasPeriodoAnterior -= mdANUALES.ITEM("DAUS").AcumuladoMensual

               Dim DiasTrabajados As Double = DiasPeriodoActual + DiasPeriodoAnterior
               Dim Pgr1 As Double

               ' With no positive taxable base this period, IMP1, SUBS and CRED are all zeroed
               ' instead.
               If mdCONPTOS.ITEM("PGR1").Total > 0 Then
                   If mdPERIODO.IsMesFin Then
                       ' At month end the base is the real month total: earlier periods' PGR1 plus
                       ' this period's. For example 2000 + 1500 gives 3500.
                       Pgr1 = IIf(DiasPeriodoActual > 0, mdANUALES.ITEM("PGR1").AcumuladoMensual + mdCONPTOS.ITEM("PGR1").Total, 0)
                   Else
                       ' Before month end the base is projected: the previous and current PGR1 per
                       ' payable day times the projection days. For example (0 + 1500) / 15 * 30.4
                       ' gives 3040. With zero payable days the base is 0.
                       Pgr1 = IIf(DiasPeriodoActual > 0, ((mdTRABAJADOR.PGR1_anterior + mdCONPTOS.ITEM("PGR1").Total) / DiasPeriodoActual) * DiasProyecta, 0)
                   End If


                   ' A PGR1 capture replaces both the stored total and the base, skipping the
                   ' projection. Because it sits inside the positive-base test, it is only reached
                   ' when PGR1 was already positive.
                   If mdCONPTOS.ITEM("PGR1").Cap1 <> 0 Then
                       mdCONPTOS.ITEM("PGR1").Total = mdCONPTOS.ITEM("PGR1").Cap1
                       Pgr1 = mdCONPTOS.ITEM("PGR1").Total
                   ElseIf mdCONPTOS.ITEM("PGR1").Cap2 <> 0 Then
                       mdCONPTOS.ITEM("PGR1").Total = mdCONPTOS.ITEM("PGR1").Cap2
                       Pgr1 = mdCONPTOS.ITEM("PGR1").Total
                   ElseIf mdCONPTOS.ITEM("PGR1").Cap3 <> 0 Then
                       mdCONPTOS.ITEM("PGR1").Total = mdCONPTOS.ITEM("PGR1").Cap3
                       Pgr1 = mdCONPTOS.ITEM("PGR1").Total
                   End If

                   Dim mdTablasISPTD As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Pgr1)
                   Dim mdTablasISPTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Pgr1)
                   Dim mdTablasISPTE As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Pgr1)

                   Dim LimiteInferior As Double = mdTablasISPTD.LimiteInferior
                   Dim CuotaFija As Double = mdTablasISPTD.CuotaFija
                   Dim PorcientoExcedente As Double = mdTablasISPTD.Excedente / 100

                   'actualizacion
                   Dim Impuesto As Double = ((Pgr1 - LimiteInferior) * PorcientoExcedente) + CuotaFija
                   If mdPERIODO.IsMesFin = True Then
                       ' At month end, tax already withheld earlier in the month is subtracted.
                       ' Otherwise the monthly tax is prorated back to this period's days.
                       Impuesto -= mdANUALES.ITEM("IMP1").AcumuladoMensual
                   Else
                       Impuesto = (Impuesto / DiasProyecta) * DiasPeriodoActual
                   End If

                   mdCONPTOS.ITEM("IMP1").Total = Impuesto
                   If mdCONPTOS.ITEM("IMP1").Capturado = True Then mdCONPTOS.ITEM("IMP1").Total = mdCONPTOS.ITEM("IMP1").Cap1

                   mdCONPTOS.ITEM("SUBS").Total = 0

                   ' The credit is the fixed fee of table 115 for the same base.
                   Dim Credito As Double = mdTablasISPTE.CuotaFija
                   If mdPERIODO.IsMesFin = True Then
                       Credito -= mdANUALES.ITEM("CRED").AcumuladoMensual
                       ' At month end the unpaid credit is prorated over the period's Dias, not
                       ' over the projection days.
                       Credito = (Credito / mdPERIODO.Dias) * DiasPeriodoActual
                   Else
                       Credito = (Credito / DiasProyecta) * DiasPeriodoActual
                   End If

                   mdCONPTOS.ITEM("CRED").Total = Credito
                   If mdCONPTOS.ITEM("CRED").Capturado = True Then mdCONPTOS.ITEM("CRED").Total = mdCONPTOS.ITEM("CRED").Cap1
               Else
                   mdCONPTOS.ITEM("IMP1").Total = 0
                   mdCONPTOS.ITEM("SUBS").Total = 0
                   mdCONPTOS.ITEM("CRED").Total = 0
               End If

               ' Splits the net into 51 (positive) or 51A (negative). At zero neither is touched.
               Dim Resultado As Double = mdCONPTOS.ITEM("IMP1").Total - mdCONPTOS.ITEM("CRED").Total

               If Resultado > 0 Then
                   mdCONPTOS.ITEM("51").Total = Resultado
                   mdCONPTOS.ITEM("51A").Total = 0
               ElseIf Resultado < 0 Then
                   mdCONPTOS.ITEM("51").Total = 0
                   mdCONPTOS.ITEM("51A").Total = Resultado
               End If

               ' Here a capture uses only Cap1. When both concepts are captured, 51A, checked
               ' last, prevails.
               If mdCONPTOS.ITEM("51").Capturado = True Then
                   mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap1
                   mdCONPTOS.ITEM("51A").Total = 0
               End If

               If mdCONPTOS.ITEM("51A").Capturado = True Then
                   mdCONPTOS.ITEM("51").Total = 0
                   mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap1
               End If

           Catch EX As Exception
               MessageBox.Show("d_51_ISR_ (" & mdTRABAJADOR.Clave.Trim & "): " & EX.Message)

           End Try

       End Function

       Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

           Dim mdTRABAJADOR As CLS_TRABAJADORc = Nothing
           Try
               mdTRABAJADOR = mTRABAJADOR

               Dim mdCONPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim mdPERIODO As CLS_PERIODO = mPERIODO
               Dim mdANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

               ' Counts the remaining periods of the month including the current one: with 4
               ' periods and the current one being the 2nd this gives 3. It is never allowed below
               ' 1.
               Dim DiasProyecta As Integer = mdPERIODO.SecuenciasMes - mdPERIODO.SecuenciaActual + 1
               If DiasProyecta <= 0 Then DiasProyecta = 1

               Dim mdPgr1 As Double
               Dim Impuesto As Double
               Dim Credito As Double

               'obtener la pguras del mes
               If mdCONPTOS.ITEM("PGR1").Capturado = True Then
                   mdCONPTOS.ITEM("PGR1").Total = mdCONPTOS.ITEM("PGR1").Cap1
                   mdPgr1 = mdCONPTOS.ITEM("PGR1").Total
               Else
                   mdPgr1 = (mdCONPTOS.ITEM("PGR1").Total * DiasProyecta) + mdANUALES.ITEM("PGR1").AcumuladoMensual
               End If

               ' Tests the period's PGR1 total, not the projected base, so a zero or negative
               ' current amount zeroes IMP1, CRED and SUBS even when earlier periods accumulated
               ' income.
               If mdCONPTOS.ITEM("PGR1").Total > 0 Then
                   Dim mdTablasISPTD As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mdPgr1)
                   Dim mdTablasISPTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mdPgr1)
                   Dim mdTablasISPTE As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mdPgr1)

                   ' A captured IMP1 skips the table, but it is still divided by the remaining
                   ' periods further down.
                   If mdCONPTOS.ITEM("IMP1").Capturado = True Then
                       mdCONPTOS.ITEM("IMP1").Total = mdCONPTOS.ITEM("IMP1").Cap1
                   Else
                       Dim LimiteInferior As Double = mdTablasISPTD.LimiteInferior
                       Dim CuotaFija As Double = mdTablasISPTD.CuotaFija
                       Dim PorcientoExcedente As Double = mdTablasISPTD.Excedente / 100
                       Impuesto = ((mdPgr1 - LimiteInferior) * PorcientoExcedente) + CuotaFija
                       mdCONPTOS.ITEM("IMP1").Total = Impuesto - mdANUALES.ITEM("IMP1").AcumuladoMensual 'nprg205 solo un impuesto., ejemplo--cuota 6514+(8666 (resto de lo avanzado)*.1120=53190 - 3571 acu
                   End If


                   If mdCONPTOS.ITEM("CRED").Capturado = True Then
                       mdCONPTOS.ITEM("CRED").Total = mdCONPTOS.ITEM("CRED").Cap1
                   Else
                       Credito = mdTablasISPTE.CuotaFija
                       ' The month's credit minus the credit already granted in earlier periods of
                       ' the month.
                       mdCONPTOS.ITEM("CRED").Total = Credito - mdANUALES.ITEM("CRED").AcumuladoMensual
                   End If

                   ' Spreads the outstanding tax and credit evenly over the remaining periods.
                   ' Captured IMP1 and CRED values are divided as well. For example 300
                   ' outstanding over 3 periods gives 100 now.
                   mdCONPTOS.ITEM("IMP1").Total /= DiasProyecta
                   mdCONPTOS.ITEM("CRED").Total /= DiasProyecta

               Else
                   mdCONPTOS.ITEM("IMP1").Total = 0
                   mdCONPTOS.ITEM("CRED").Total = 0
                   mdCONPTOS.ITEM("SUBS").Total = 0
               End If

               ' Same split as the other tax methods: positive goes to 51, negative to 51A, and
               ' zero writes neither.
               Dim Resultado As Double = mdCONPTOS.ITEM("IMP1").Total - mdCONPTOS.ITEM("CRED").Total

               If Resultado > 0 Then
                   mdCONPTOS.ITEM("51").Total = Resultado
                   mdCONPTOS.ITEM("51A").Total = 0
               ElseIf Resultado < 0 Then
                   mdCONPTOS.ITEM("51").Total = 0
                   mdCONPTOS.ITEM("51A").Total = Resultado
               End If

               ' A captured 51 takes its first nonzero capture and always clears 51A. A captured
               ' 51A, handled afterward, clears 51 in turn.
               If mdCONPTOS.ITEM("51").Capturado = True Then
                   If mdCONPTOS.ITEM("51").Cap1 <> 0 Then
                       mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap1
                   ElseIf mdCONPTOS.ITEM("51").Cap2 <> 0 Then
                       mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap2
                   ElseIf mdCONPTOS.ITEM("51").Cap3 <> 0 Then
                       mdCONPTOS.ITEM("51").Total = mdCONPTOS.ITEM("51").Cap3
                   End If
                   mdCONPTOS.ITEM("51A").Total = 0
               End If

               If mdCONPTOS.ITEM("51A").Capturado = True Then
                   If mdCONPTOS.ITEM("51A").Cap1 <> 0 Then
                       mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap1
                   ElseIf mdCONPTOS.ITEM("51A").Cap2 <> 0 Then
                       mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap2
                   ElseIf mdCONPTOS.ITEM("51A").Cap3 <> 0 Then
                       mdCONPTOS.ITEM("51A").Total = mdCONPTOS.ITEM("51A").Cap3
                   End If
                   mdCONPTOS.ITEM("51").Total = 0
               End If

           Catch EX As Exception
               MessageBox.Show("d_51_ISPT_Proyecta (" & mdTRABAJADOR.Clave.Trim & "): " & EX.Message)

           End Try

       End Function

#End Region

   End Class
