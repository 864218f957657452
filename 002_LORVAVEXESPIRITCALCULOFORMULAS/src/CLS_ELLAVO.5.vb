' Computes payroll concepts for one worker and period by reading and writing entries of a shared
' concept collection, keyed by concept code. The perception routines set each concept's Total from
' captured values or from a formula. Where captured values apply, the first non-zero of Cap1, Cap2
' and Cap3 wins. They then split the Total into exempt and taxable parts, adding the taxable part
' to PGR1 and, for vouchers, the exempt part to EXEN. The tax routines read PGR1 as the taxable
' base, so they must run after every perception of the period has been added. They write IMP1
' (tax) and CRED (credit), then put the net into 51 when positive or 51A when negative, and
' captured values on 51 or 51A can replace that result. Each routine catches its own exceptions,
' shows them in a message box and returns without rethrowing, so a failure can leave concepts
' partly updated.
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_ELLAVO : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the Total of concept 43A, either from captured values or from concepts 54 and 71, which
    ''' must already hold their values for this period. It touches no other concept and does not add
    ''' to PGR1.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim cCONCEPTO As CLS_CONCEPTO

        Try
            With mCONCEPTOS
                cCONCEPTO = .Item("43A")

                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, and if all
                ' three are zero the Total is forced to zero rather than left unchanged.
                If cCONCEPTO.Capturado Then
                    If cCONCEPTO.Cap1 <> 0 Then
                        cCONCEPTO.Total = cCONCEPTO.Cap1
                    ElseIf cCONCEPTO.Cap2 <> 0 Then
                        cCONCEPTO.Total = cCONCEPTO.Cap2
                    ElseIf cCONCEPTO.Cap3 <> 0 Then
                        cCONCEPTO.Total = cCONCEPTO.Cap3
                    Else
                        cCONCEPTO.Total = 0
                    End If
                Else
                    ' Division binds before subtraction, so half of concept 71's current Total is
                    ' taken from concept 54's annual accumulation: 12000 accumulated and 2000 in
                    ' 71 give 11000.
                    cCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With 'mCONCEPTOS

            Return Nothing

        Catch EX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & EX.Message)
        End Try

    End Function


    ''' <summary>
    ''' Folds concepts 44, 44A and 28 into 44Z and then clears those three, so their amounts are
    ''' counted once, under 44Z only.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' If 44Z is captured but all three captures are zero, its Total keeps whatever
                ' value it already had.
                If .Item("44Z").Capturado Then

                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are cleared in both branches. This means a second call in the same
                ' calculation, without capture, would leave 44Z at zero, because the sums it reads
                ' were already reset.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0


                ' 44Z is recorded as neither exempt nor taxable, and nothing is added to PGR1 or
                ' EXEN here.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

            Return Nothing

        Catch EX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes grocery vouchers for concept 45, caps them at a limit derived from the minimum
    ''' wage, and splits them into an exempt part (EX49, EXEN) and a taxable part (PGR1).
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cTRA As CLS_TRABAJADORc
        Try
            Dim cPER As CLS_PERIODO = mPERIODO
            cTRA = mTRABAJADOR
            Dim cCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Paid days are current days plus vacation days plus concept 02. The Integer target
            ' means any fractional day totals are rounded on assignment.
            Dim Dias As Integer = cCONS.Item("DVIG").Total + cCONS.Item("DVAC").Total + cCONS.Item("02").Total
            Dim VD, VDMensual, SD, DiasDelMes, VDEX, VDGR As Double
            SD = GetSalarioMinimo_(cTRA, cPER)
            ' The monthly cap is 15 times the minimum wage, rounded to whole units. It is then
            ' prorated by the days paid over the period's days: a wage of 100 gives 1500, and 10
            ' of 15 days gives a limit of 1000.67.
            VDMensual = SD * 15
            VDMensual = Math.Round(VDMensual, 0)
            VD = (VDMensual / cPER.Dias) * Dias

            ''capturados
            With mCONCEPTOS
                ' Captured vouchers use Cap1 only. Otherwise the daily rate for the worker's
                ' category ("S" or any other value) is multiplied by the paid days.
                If .Item("45").Capturado Then
                    VDGR = .Item("45").Cap1
                Else
                    If cTRA.CategoriaFactor = "S" Then
                        DiasDelMes = gPARAMS02.ValesDespensaSc
                        VDGR = DiasDelMes * Dias
                    Else
                        DiasDelMes = gPARAMS02.ValesDespensaCc
                        VDGR = DiasDelMes * Dias
                    End If

                End If
                ' No amount may exceed the prorated limit, whether captured or computed.
                If VDGR > VD Then
                    VDGR = VD
                End If
                ' Only a fraction strictly above one half rounds up. 1000.5 becomes 1000, and
                ' 1000.67 becomes 1001. The Double is converted to Decimal for the truncation.
                If (VDGR - Decimal.Truncate(VDGR)) > 0.5 Then
                    VDGR = Decimal.Truncate(VDGR) + 1
                Else
                    VDGR = Decimal.Truncate(VDGR)
                End If
                .Item("45").Total = VDGR

                ' Because rounding can lift the total just above the limit, the exempt part is the
                ' lesser of the two. With a limit of 1000.67 and a total of 1001, the exempt part
                ' is 1000.67 and 0.33 is taxable.
                VDEX = IIf(.Item("45").Total <= VD, .Item("45").Total, VD)
                .Item("EX49").Total = VDEX
                ' EXEN and PGR1 are running sums shared with the other routines, so this routine
                ' must run once per calculation or its amounts are counted twice.
                mCONCEPTOS.Item("EXEN").Total += .Item("EX49").Total
                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)


                .Item("45").Exento = VDEX
                .Item("45").Gravado = (.Item("45").Total - .Item("45").Exento)
            End With

        Catch EX As Exception

            MessageBox.Show("p_45_VALES_DESPENSA_ (" & cTRA.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Complementary vouchers for concept 45A come only from a Cap1 capture. The whole amount is
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Resetting first guarantees a zero Total when the concept is not captured, so a
                ' value left from an earlier run is not added to PGR1 again.
                .Item("45A").Total = 0
                If .Item("45A").Capturado Then


                    .Item("45A").Total = .Item("45A").Cap1

                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = (.Item("45A").Total - .Item("45A").Exento)
            End With

        Catch EX As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & EX.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the incapacity subsidy for concept 46 from the worker's daily salary and is driven
    ''' only by non-zero captures; Capturado is not checked.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                gTRABAJADOR = mTRABAJADOR

                ' Cap1 is a day count paid at 40 percent, Cap2 is a day count paid in full, and
                ' Cap3 is a direct amount. With a daily salary of 300 and Cap1 of 5, the Total is
                ' 600.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = gTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = gTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' If all captures are zero, the Total is left as it was and that existing value is
                ' still added to PGR1.
                .Item("PGR1").Total += .Item("46").Total

                .Item("46").Exento = 0
                .Item("46").Gravado = (.Item("46").Total - .Item("46").Exento)
            End With

        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes a net-salary adjustment for concept 50 from the first non-zero capture and treats all
    ''' of it as taxable in PGR1. If there is no capture, the earlier Total stays in place.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'AJUSTE DE SUELDOS NETOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = (.Item("50").Total - .Item("50").Exento)
            End With

        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the housing-credit reimbursement for concept 56B from the first non-zero capture and
    ''' adds it in full to PGR1 as taxable. If there is no capture, the earlier Total is kept.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                .Item("56B").Gravado = (.Item("56B").Total - .Item("56B").Exento)

            End With

        Catch EX As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & EX.Message)
        End Try


    End Function


#Region "IMPUESTOS"

    ''' <summary>
    ''' Computes in 51B the tax attributable to profit-sharing payments 31 and 31A when their
    ''' Reglamento is 86. Each amount is converted to a monthly equivalent and taxed on top of a
    ''' 30-day salary.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasPagados As Integer
        Dim dblSueldoMensual As Double
        Dim calculoISpt As New CLS_IMPUESTOS
        Dim calculoISpt_ANUAL As New CLS_IMPUESTOS
        Dim calculoISpt_AntiGuedad As New CLS_IMPUESTOS

        Dim cCONSTANTES As CLS_COLLECTION_CONCEPTOS

        Try
            With mCONCEPTOS

                Dim dblTotalGravado As Double
                cCONSTANTES = mCONCEPTOS

                DiasPagados = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The base monthly salary is always 30 days of the daily salary, whatever the
                ' length of the period. Its tax is the reference the increment is measured
                ' against.
                dblSueldoMensual = mTRABAJADOR.SueldoDiario * 30

                Dim dblISptDif As Double
                Dim dblGravaProm As Double
                Dim dblGravadoAnual As Double
                Dim dblBase As Double
                Dim ISPT_PROMEDIO As Double = 0
                calculoISpt.CalculoReglamento113_(dblSueldoMensual)
                '30.4 = 365/12

                'PTU
                If mCONCEPTOS.Item("31").Reglamento = 86 Then
                    ' Only the taxable part of 31 is used: the Total minus its exempt concept
                    ' EX31.
                    dblTotalGravado = (.Item("31").Total - .Item("EX31").Total)

                    ' The annual amount is scaled to one month. For example, 3650 taxable becomes
                    ' 304 per month.
                    dblGravadoAnual = (dblTotalGravado / 365) * 30.4
                    dblBase = dblSueldoMensual + dblGravadoAnual
                    calculoISpt_ANUAL.CalculoReglamento113_(dblBase)

                    ' The extra tax caused by adding that monthly share is divided by the share,
                    ' giving an effective rate. That rate is then applied to the whole taxable
                    ' amount. If the extra tax is 60 on 304, the rate is about 0.197, and 3650
                    ' gives about 720.
                    dblISptDif = calculoISpt_ANUAL.ISPT - calculoISpt.ISPT 'diferencia entre el ISPT que corresponde un mes con el PTU 
                    ' The guard prevents a division by zero when there is no taxable amount.
                    If dblGravadoAnual <> 0 Then

                        dblGravaProm = dblISptDif / dblGravadoAnual 'proporcion del ISPT en los dias 
                        ISPT_PROMEDIO += (dblTotalGravado * dblGravaProm) 'ISPT para el pago de PTU

                    Else
                        ISPT_PROMEDIO += 0 'ISPT para el pago de PTU
                    End If
                Else
                    ISPT_PROMEDIO += 0 'ISPT para el pago de PTU
                End If


                If mCONCEPTOS.Item("31A").Reglamento = 86 Then
                    ' Concept 31A is taken in full, with no exempt part removed. Its tax is added
                    ' to the result already accumulated for 31.
                    dblTotalGravado = (.Item("31A").Total)

                    dblGravadoAnual = (dblTotalGravado / 365) * 30.4
                    dblBase = dblSueldoMensual + dblGravadoAnual
                    calculoISpt_ANUAL.CalculoReglamento113_(dblBase)

                    dblISptDif = calculoISpt_ANUAL.ISPT - calculoISpt.ISPT 'diferencia entre el ISPT que corresponde un mes con el PTU 
                    If dblGravadoAnual <> 0 Then

                        dblGravaProm = dblISptDif / dblGravadoAnual 'proporcion del ISPT en los dias 
                        ISPT_PROMEDIO += (dblTotalGravado * dblGravaProm) 'ISPT para el pago de PTU

                    Else
                        ISPT_PROMEDIO += 0 'ISPT para el pago de PTU
                    End If
                Else
                    ISPT_PROMEDIO += 0  'ISPT para el pago de PTU
                End If

                ' 51B is always overwritten, and is zero when neither concept uses Reglamento 86.
                .Item("51B").Total = ISPT_PROMEDIO
            End With 'mCONCEPTOS

        Catch EX As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the period tax directly from the period's tax table, without projection. The
    ''' taxable base is PGR1, and the result goes into IMP1, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mSUELDO_NG As Double
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim mISPT_PERIODO As Double

        Dim mSUBSIDIO As Double
        Dim mISPT_TOTAL As Double
        Dim cTRA As CLS_TRABAJADORc
        Try
            cTRA = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            mSUELDO_NG = cCONCEPTOS.Item("PGR1").Total

            mISPT_PERIODO = 0
            mSUBSIDIO = 0
            ' A zero or negative base skips the table lookups, so both tax and subsidy become
            ' zero.
            If mSUELDO_NG > 0 Then
                mISPT_PERIODO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSUELDO_NG)
                mSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSUELDO_NG)
            End If


            cCONCEPTOS.Item("IMP1").Total = mISPT_PERIODO
            cCONCEPTOS.Item("CRED").Total = mSUBSIDIO

            ' A positive net goes to 51 and clears 51A. A negative net is stored in 51A as a
            ' negative number. An exact zero leaves both unchanged from any earlier value.
            mISPT_TOTAL = cCONCEPTOS.Item("IMP1").Total - cCONCEPTOS.Item("CRED").Total

            If mISPT_TOTAL > 0 Then
                cCONCEPTOS.Item("51").Total = mISPT_TOTAL
                cCONCEPTOS.Item("51A").Total = 0
            Else
                If mISPT_TOTAL < 0 Then
                    cCONCEPTOS.Item("51").Total = 0
                    cCONCEPTOS.Item("51A").Total = mISPT_TOTAL
                End If
            End If


            ' Captured 51 replaces the computed result and clears 51A. If all of its captures are
            ' zero, 51 keeps the value computed above.
            If cCONCEPTOS.Item("51").Capturado = True Then
                cCONCEPTOS.Item("51A").Total = 0
                If Not cCONCEPTOS.Item("51").Cap1 = 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap1
                ElseIf Not cCONCEPTOS.Item("51").Cap2 = 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap2
                ElseIf Not cCONCEPTOS.Item("51").Cap3 = 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' 51A is checked last, so if both are captured, 51A wins and 51 is zeroed.
            If cCONCEPTOS.Item("51A").Capturado = True Then
                cCONCEPTOS.Item("51").Total = 0
                If Not cCONCEPTOS.Item("51A").Cap1 = 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap1
                ElseIf Not cCONCEPTOS.Item("51A").Cap2 = 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap2
                ElseIf Not cCONCEPTOS.Item("51A").Cap3 = 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap3
                End If
            End If
        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & cTRA.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes monthly tax by projecting the base to a full month. On month-end periods it settles
    ''' the whole month against the tax and credit already withheld. On other periods it prorates
    ''' the monthly tax to the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim cANTERIOR As CLS_COLLECTION_CONCEPTOS
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dblTotalIsptDias As Double

        Dim dblDiasDevengadosMes As Double
        Dim dblDiasAnteriores As Double
        Dim dblDiasProyectados As Double
        Dim dblDiasProyectar As Double

        Dim tablaIspt113 As CLS_TABLAS_IMPUESTOS
        Dim tablaIspt114 As CLS_TABLAS_IMPUESTOS
        Dim tablaIspt115 As CLS_TABLAS_IMPUESTOS

        Dim cPERIODO As CLS_PERIODO

        Dim mTR As CLS_TRABAJADORc
        Try
            mTR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cANTERIOR = mANUALES

            ''Proyección de dias
            dblDiasProyectar = gPARAMS02.DiasProyecta 'Dias de proyección del mes
            ' Days in this period include pending, vacation, extra and separation days. Earlier
            ' days in the month count only regular, pending and vacation days.
            dblDiasDevengadosMes = cCONCEPTOS.Item("DVIG").Total + cCONCEPTOS.Item("DPEND").Total + cCONCEPTOS.Item("DVAC").Total + cCONCEPTOS.Item("DIASC").Total + cCONCEPTOS.Item("SEPD").Total
            dblDiasAnteriores = cANTERIOR.Item("DVIG").AcumuladoMensual + cANTERIOR.Item("DPEND").AcumuladoMensual + cANTERIOR.Item("DVAC").AcumuladoMensual
            dblDiasProyectados = dblDiasDevengadosMes + dblDiasAnteriores
            ' A zero or negative PGR1 skips the tables and sets IMP1, SUBS and CRED to zero.
            If cCONCEPTOS.Item("PGR1").Total > 0 Then

                'PROYECCION EN EL TOTAL
                If cPERIODO.IsMesFin = True Then
                    ' At month end the base is the actual monthly total: PGR1 accumulated earlier
                    ' in the month plus this period. It is zero when no days were earned now.
                    dblTotalIsptDias = IIf(dblDiasDevengadosMes > 0, cANTERIOR.Item("PGR1").AcumuladoMensual + cCONCEPTOS.Item("PGR1").Total, 0)
                Else
                    ' Example: 5000 earlier plus 5000 now over 15 earlier and 15 current days,
                    ' projected to 30 days, gives a monthly base of 10000.
                    dblTotalIsptDias = IIf(dblDiasDevengadosMes > 0, (((mTR.PGR1_anterior) + cCONCEPTOS.Item("PGR1").Total) / dblDiasProyectados) * dblDiasProyectar, 0)

                End If
                ' Any non-zero PGR1 capture replaces both the stored PGR1 and the projected base,
                ' so a captured amount is treated as already monthly.
                If cCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Cap1
                    dblTotalIsptDias = cCONCEPTOS.Item("PGR1").Total
                ElseIf cCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Cap2
                    dblTotalIsptDias = cCONCEPTOS.Item("PGR1").Total
                ElseIf cCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Cap3
                    dblTotalIsptDias = cCONCEPTOS.Item("PGR1").Total
                End If

                tablaIspt113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblTotalIsptDias)
                tablaIspt114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblTotalIsptDias)
                tablaIspt115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblTotalIsptDias)

                Dim dblInferior, dblCuotaFija, dblExcedente, dblISPT, dblCredito As Double
                dblInferior = tablaIspt113.LimiteInferior
                dblCuotaFija = tablaIspt113.CuotaFija
                dblExcedente = tablaIspt113.Excedente / 100

                ' Standard bracket formula: excess over the lower limit, times the percentage,
                ' plus the fixed fee. With a base of 10000, a lower limit of 8000, 20 percent and
                ' a fee of 500, the tax is 900.
                dblISPT = ((dblTotalIsptDias - dblInferior) * dblExcedente) + dblCuotaFija

                ' At month end, tax already charged this month is subtracted. Otherwise the
                ' monthly tax is prorated, so 900 over 30 projected days with 15 days earned gives
                ' 450.
                If cPERIODO.IsMesFin = True Then
                    dblISPT = dblISPT - cANTERIOR.Item("IMP1").AcumuladoMensual
                Else
                    dblISPT = (dblISPT / dblDiasProyectar) * dblDiasDevengadosMes
                End If
                cCONCEPTOS.Item("IMP1").Total = dblISPT
                If cCONCEPTOS.Item("IMP1").Capturado = True Then
                    If Not cCONCEPTOS.Item("IMP1").Cap1 = 0 Then
                        cCONCEPTOS.Item("IMP1").Total = cCONCEPTOS.Item("IMP1").Cap1
                    ElseIf Not cCONCEPTOS.Item("IMP1").Cap2 = 0 Then
                        cCONCEPTOS.Item("IMP1").Total = cCONCEPTOS.Item("IMP1").Cap2
                    ElseIf Not cCONCEPTOS.Item("IMP1").Cap3 = 0 Then
                        cCONCEPTOS.Item("IMP1").Total = cCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If
                ' SUBS is always zeroed here, so the net below depends only on IMP1 and CRED.
                cCONCEPTOS.Item("SUBS").Total = 0

                ' The credit is the fixed fee of table 115. It is reduced or prorated the same way
                ' as the tax, and its captures apply even without the Capturado flag.
                dblCredito = tablaIspt115.CuotaFija
                If cPERIODO.IsMesFin = True Then
                    dblCredito = dblCredito - cANTERIOR.Item("CRED").AcumuladoMensual
                Else
                    dblCredito = (dblCredito / dblDiasProyectar) * dblDiasDevengadosMes
                End If
                cCONCEPTOS.Item("CRED").Total = dblCredito
                If Not cCONCEPTOS.Item("CRED").Cap1 = 0 Then
                    cCONCEPTOS.Item("CRED").Total = cCONCEPTOS.Item("CRED").Cap1
                ElseIf Not cCONCEPTOS.Item("CRED").Cap2 = 0 Then
                    cCONCEPTOS.Item("CRED").Total = cCONCEPTOS.Item("CRED").Cap2
                ElseIf Not cCONCEPTOS.Item("CRED").Cap3 = 0 Then
                    cCONCEPTOS.Item("CRED").Total = cCONCEPTOS.Item("CRED").Cap3
                End If

            Else
                cCONCEPTOS.Item("IMP1").Total = 0
                cCONCEPTOS.Item("SUBS").Total = 0
                cCONCEPTOS.Item("CRED").Total = 0
            End If

            Dim dblISPT_DEL_MES As Double
            ' The sign of the net decides whether the amount goes to 51 or to 51A. An exact zero
            ' leaves both untouched.
            dblISPT_DEL_MES = (cCONCEPTOS.Item("IMP1").Total) - (cCONCEPTOS.Item("SUBS").Total + cCONCEPTOS.Item("CRED").Total)
            If dblISPT_DEL_MES > 0 Then
                cCONCEPTOS.Item("51").Total = dblISPT_DEL_MES
                cCONCEPTOS.Item("51A").Total = 0
            ElseIf dblISPT_DEL_MES < 0 Then
                cCONCEPTOS.Item("51").Total = 0
                cCONCEPTOS.Item("51A").Total = dblISPT_DEL_MES
            End If

            ' A negative month-end credit balance is scaled by the days covered over the
            ' projection days. For example, -100 with 28 of 30 days gives -93.33.
            If cPERIODO.IsMesFin = True And cCONCEPTOS.Item("51A").Total < 0 Then
                cCONCEPTOS.Item("51A").Total = (cCONCEPTOS.Item("51A").Total / dblDiasProyectar) * dblDiasProyectados
            End If

            If cCONCEPTOS.Item("51").Capturado = True Then
                cCONCEPTOS.Item("51A").Total = 0
                If Not cCONCEPTOS.Item("51").Cap1 = 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap1
                ElseIf Not cCONCEPTOS.Item("51").Cap2 = 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap2
                ElseIf Not cCONCEPTOS.Item("51").Cap3 = 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap3
                End If
            End If


            ' 51A is processed after 51, so when both are captured, 51A's value stands and 51 is
            ' zeroed.
            If cCONCEPTOS.Item("51A").Capturado = True Then
                cCONCEPTOS.Item("51").Total = 0
                If Not cCONCEPTOS.Item("51A").Cap1 = 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap1
                ElseIf Not cCONCEPTOS.Item("51A").Cap2 = 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap2
                ElseIf Not cCONCEPTOS.Item("51A").Cap3 = 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch EX As Exception
            MessageBox.Show("d_51_ISR_ (" & mTR.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the tax across the remaining sequences of the month. Tax and credit are computed on
    ''' the projected total, less what was already charged, and the balance is spread evenly over
    ''' the periods left.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim cANTERIOR As CLS_COLLECTION_CONCEPTOS
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim tablaIspt113 As CLS_TABLAS_IMPUESTOS
        Dim tablaIspt114 As CLS_TABLAS_IMPUESTOS
        Dim tablaIspt115 As CLS_TABLAS_IMPUESTOS
        Dim cPERIODO As CLS_PERIODO
        Dim meses_faltan As Integer

        Dim mTR As CLS_TRABAJADORc
        Try
            mTR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cANTERIOR = mANUALES

            ''proyección
            meses_faltan = cPERIODO.SecuenciasMes - cPERIODO.SecuenciaActual + 1

            If meses_faltan <= 0 Then meses_faltan = 1 'si es la ultima quincena se divide entre uno para que solo tome los valores de la quincena

            ''-ISPT y Crédito al Salario
            Dim dblTablaPrincipal As Double

            ' A captured PGR1 takes Cap1 only, even if it is zero, and that amount is used as the
            ' base without projection.
            If cCONCEPTOS.Item("PGR1").Capturado = True Then
                cCONCEPTOS.Item("PGR1").Total = cCONCEPTOS.Item("PGR1").Cap1
                dblTablaPrincipal = cCONCEPTOS.Item("PGR1").Total
            Else
                ' The current taxable amount is repeated for each remaining sequence and added to
                ' what has been accumulated. For example, 5000 times 5 plus 95000 gives 120000.
                dblTablaPrincipal = (cCONCEPTOS.Item("PGR1").Total * meses_faltan) + cANTERIOR.Item("PGR1").AcumuladoMensual
            End If

            ' The check uses the current PGR1, not the projected base, so a zero current amount
            ' yields no tax even if amounts were accumulated earlier.
            If cCONCEPTOS.Item("PGR1").Total > 0 Then

                tablaIspt113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblTablaPrincipal)
                tablaIspt114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblTablaPrincipal)
                tablaIspt115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblTablaPrincipal)

                If cCONCEPTOS.Item("IMP1").Capturado = True Then
                    cCONCEPTOS.Item("IMP1").Total = cCONCEPTOS.Item("IMP1").Cap1
                Else
                    Dim dblInferior, dblCuotaFija, dblExcedente, dblISPT As Double
                    dblInferior = tablaIspt113.LimiteInferior
                    dblCuotaFija = tablaIspt113.CuotaFija
                    dblExcedente = tablaIspt113.Excedente / 100

                    dblISPT = ((dblTablaPrincipal - dblInferior) * dblExcedente) + dblCuotaFija
                    ' The tax on the projected total, less IMP1 already charged, is the balance
                    ' still owed for the remaining periods.
                    cCONCEPTOS.Item("IMP1").Total = dblISPT - cANTERIOR.Item("IMP1").AcumuladoMensual
                End If

                If cCONCEPTOS.Item("CRED").Capturado = True Then
                    cCONCEPTOS.Item("CRED").Total = cCONCEPTOS.Item("CRED").Cap1
                Else
                    Dim dblCredito As Double
                    dblCredito = tablaIspt115.CuotaFija
                    cCONCEPTOS.Item("CRED").Total = dblCredito - cANTERIOR.Item("CRED").AcumuladoMensual
                End If

                ' Captured IMP1 and CRED values are also divided by the remaining count. With 5
                ' remaining, a balance of 1000 becomes 200 for this period.
                cCONCEPTOS.Item("IMP1").Total = cCONCEPTOS.Item("IMP1").Total / meses_faltan 'meses faltantes
                cCONCEPTOS.Item("CRED").Total = cCONCEPTOS.Item("CRED").Total / meses_faltan 'meses faltantes

            Else
                cCONCEPTOS.Item("IMP1").Total = 0
                cCONCEPTOS.Item("CRED").Total = 0
                cCONCEPTOS.Item("SUBS").Total = 0
            End If

            '-- Actualiza los Conceptos 51 y 51A
            Dim dblISPT_DEL_MES As Double
            ' As in the other routines, a positive net goes to 51 and a negative net to 51A, and a
            ' zero net leaves both as they were.
            dblISPT_DEL_MES = (cCONCEPTOS.Item("IMP1").Total) - (cCONCEPTOS.Item("CRED").Total)
            If dblISPT_DEL_MES > 0 Then
                cCONCEPTOS.Item("51").Total = dblISPT_DEL_MES
                cCONCEPTOS.Item("51A").Total = 0
            ElseIf dblISPT_DEL_MES < 0 Then
                cCONCEPTOS.Item("51").Total = 0
                cCONCEPTOS.Item("51A").Total = dblISPT_DEL_MES
            End If

            '''Permitir Modificar Conceptos
            If cCONCEPTOS.Item("51").Capturado = True Then
                If cCONCEPTOS.Item("51").Cap1 <> 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap1
                ElseIf cCONCEPTOS.Item("51").Cap2 <> 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap2
                ElseIf cCONCEPTOS.Item("51").Cap3 <> 0 Then
                    cCONCEPTOS.Item("51").Total = cCONCEPTOS.Item("51").Cap3
                End If
                cCONCEPTOS.Item("51A").Total = 0
            End If

            ' Checked after 51, so a captured 51A overrides a captured 51 and sets 51 to zero.
            If cCONCEPTOS.Item("51A").Capturado = True Then
                If cCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap1
                ElseIf cCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap2
                ElseIf cCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    cCONCEPTOS.Item("51A").Total = cCONCEPTOS.Item("51A").Cap3
                End If
                cCONCEPTOS.Item("51").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTR.Clave.Trim & "): " & EX.Message)
        End Try

    End Function


#End Region

End Class
