' Payroll formula routines that read a worker, a period and the concept collection, and write
' their results into concept totals keyed by code; none of them returns a value. The provision
' routines build a day count from the DVIG, DICG, DVAC and DPEND totals and multiply it by a daily
' wage and a rate. The rate comes from the global rate tables or is written into the code. Every
' provision routine except PIMSP lets a captured concept replace the formula with its first
' non-zero capture value. The summing routines fill PERC, NOGR and DEDU, and the payment routines
' split PERC minus DEDU by payment type, so PERC and DEDU must be computed first. Each routine
' catches its own exceptions and shows a message box naming the routine, and totals already
' written stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the employer provisions for the period from the rate row, the worker's integrated
    ''' salary and the counted days, and writes PROIV, PROCV and PIMSP. It has no capture check, so
    ''' a captured PIMSP value is recomputed like any other.
    ''' </summary>
    Public Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            Dim MyConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The base is UMA_Diario when the PIMSP concept's AplicaUma is "SI", otherwise
            ' SalarioMinimoDf. IIf evaluates both branches, so both parameters are read either
            ' way. With a base of 100, Tope25 is 2,500 and Tope3 is 300.
            Dim SalarioMinimo As Double = IIf(MyConceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Tope25 As Double = SalarioMinimo * 25
            Dim Tope3 As Double = SalarioMinimo * 3
            Dim myRow As DataRow
            Dim Aux() As DataRow
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RT As Double
            Dim IVP As Double
            Dim GUARD As Double
            Dim IVST As Double
            Dim Retiro As Double
            Dim CVP As Double
            Dim APINF As Double
            Dim DiasVig As Integer
            Dim DiasVac As Integer
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer
            Dim DiasHav As Integer

            Dim myDataRow As DataRow
            ' Takes the newest rate row dated on or before the period's end date. With no such
            ' row every rate stays 0, so all amounts and PIMSP come out 0.
            Dim ArrDataRow() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If ArrDataRow.Length > 0 Then
                myDataRow = ArrDataRow(0)
                ' Only retiro, cvp and APINF are guarded against DBNull. A null in any column read
                ' before them fails the conversion to Double and sends the whole provision to the
                ' catch block.
                CFP = myDataRow.Item("cfp")
                CPP = myDataRow.Item("cpp")
                PDP = myDataRow.Item("pdp")
                CRPP = myDataRow.Item("crpp")
                IVP = myDataRow.Item("ivp")
                GUARD = myDataRow.Item("guard")
                IVST = myDataRow.Item("ivst")
                Retiro = CDbl(IIf(Not IsDBNull(myDataRow.Item("retiro")), myDataRow.Item("retiro"), 0))
                CVP = CDbl(IIf(Not IsDBNull(myDataRow.Item("cvp")), myDataRow.Item("cvp"), 0))
                APINF = CDbl(IIf(Not IsDBNull(myDataRow.Item("APINF")), myDataRow.Item("APINF"), 0))
            End If

            ' Every amount below uses the day count DiasVig + DiasVac + DiasHav. CInt rounds half
            ' to even, so a total of 14.5 becomes 14 and 15.5 becomes 16.
            DiasVig = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            DiasVac = CInt(mCONCEPTOS("DVAC").Total)
            DiasHav = CInt(mCONCEPTOS("DPEND").Total)
            DiasInca = CInt(mCONCEPTOS("DINCAP").Total)
            DiasMedico = CInt(mCONCEPTOS("DIASM").Total)
            DiasSusp = CInt(mCONCEPTOS("DIAST").Total)
            DiasAus = CInt(mCONCEPTOS("DAUS").Total)

            Dim Dias_Aus = CInt(MyConceptos("DAUS").Total)
            Dim Dias_Incap = CInt(MyConceptos("DINCAP").Total)

            ' The risk rate comes from the first gdtREgPATRONALES row matching the worker's key. A
            ' worker with no such row gets a rate of 0 and no RT amount.
            Aux = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If Aux.Length > 0 Then
                myRow = Aux(0)
                RT = myRow("RIESGO_TRABAJO")
            Else
                RT = 0.0
            End If

            ' CFP is charged on the base wage rather than the worker's salary, so it does not
            ' change with pay. A base of 100 over 15 days at a rate of 10 gives 100 × 15 × 0.10 =
            ' 150.
            Dim CFP_MONTO As Double = SalarioMinimo * (DiasVig + DiasVac + DiasHav) * (CFP / 100)
            Dim CPP_MONTO As Double
            ' PDP, CRPP, RT and GUARD apply their percentage to the full integrated salary over
            ' the counted days, with no cap.
            Dim PDP_MONTO As Double = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (PDP / 100)
            Dim CRPP_MONTO As Double = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (CRPP / 100)
            Dim RT_MONTO As Double = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (RT / 100)
            Dim IVP_MONTO As Double
            Dim GUARD_MONTO As Double = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (GUARD / 100)

            Dim CVP_MONTO As Double
            Dim APINF_MONTO As Double


            ' CPP applies only to the part of the integrated salary above Tope3. With a base of
            ' 100 and a salary of 500 the excess is 200, and 15 days at a rate of 1.1 give 200 ×
            ' 15 × 0.011 = 33. At or below Tope3 the amount is 0.
            If mTRABAJADOR.SueldoIntegrado > Tope3 Then   'SCI (3 SMDF)
                CPP_MONTO = (mTRABAJADOR.SueldoIntegrado - Tope3) * (DiasVig + DiasVac + DiasHav) * (CPP / 100)   'SCI (Excedente Tope 3 SMDF - SCI (3 SMDF)
            Else
                CPP_MONTO = 0.0
            End If

            ' From Tope25 upward, the base wage times the IVST value replaces the salary. With a
            ' base of 100, IVST 25, 15 days and IVP 0.625, the amount is 100 × 25 × 15 × 0.00625 =
            ' 234.375 whatever the salary. This test is >= while the CPP test is strict >.
            If mTRABAJADOR.SueldoIntegrado >= Tope25 Then  'SCI (25 SMDF)
                IVP_MONTO = SalarioMinimo * IVST * (DiasVig + DiasVac + DiasHav) * (IVP / 100)
            Else
                IVP_MONTO = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (IVP / 100)
            End If


            ' CVP and APINF use the same capped base and the same >= Tope25 test as IVP.
            If mTRABAJADOR.SueldoIntegrado >= Tope25 Then  'SCI (25 SMDF)
                CVP_MONTO = SalarioMinimo * IVST * (DiasVig + DiasVac + DiasHav) * (CVP / 100)
                APINF_MONTO = SalarioMinimo * IVST * (DiasVig + DiasVac + DiasHav) * (APINF / 100)
            Else
                CVP_MONTO = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (CVP / 100)
                APINF_MONTO = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * (APINF / 100)
            End If

            ' PROIV and PROCV receive the IVP and CVP amounts on their own, and both amounts are
            ' also included in the PIMSP sum below.
            mConceptos("PROIV").Total = IVP_MONTO
            mConceptos("PROCV").Total = CVP_MONTO

            ' PIMSP is the sum of the eight amounts CFP, CPP, PDP, CRPP, RT, IVP, GUARD and CVP.
            ' The function returns Nothing, so callers read the result from the concept totals.
            mConceptos("PIMSP").Total = CFP_MONTO + CPP_MONTO + PDP_MONTO + CRPP_MONTO + RT_MONTO + IVP_MONTO + GUARD_MONTO + CVP_MONTO
        Catch ex As Exception
            ' Any exception shows a message and stops the calculation. Since the totals are
            ' written only at the end, a failure leaves PROIV, PROCV and PIMSP with their previous
            ' values.
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets PINFP from a captured value or, when nothing is captured, as 5 percent of the
    ''' integrated salary over the counted days.
    ''' </summary>
    Public Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim myConcepto As CLS_CONCEPTO = mCONCEPTOS("PINFP")
            Dim DiasVig As Integer = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            Dim DiasVac As Integer = CInt(mCONCEPTOS("DVAC").Total)
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer

            Dim DiasHav As Integer = CInt(mConceptos("DPEND").Total)

            DiasInca = CInt(mConceptos("DINCAP").Total)
            DiasMedico = CInt(mConceptos("DIASM").Total)
            DiasSusp = CInt(mConceptos("DIAST").Total)
            DiasAus = CInt(mConceptos("DAUS").Total)

            ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, in that order.
            ' When all three are 0 the total is 0, whatever the formula would give.
            If myConcepto.Capturado Then
                If myConcepto.Cap1 <> 0 Then
                    myConcepto.Total = myConcepto.Cap1
                ElseIf myConcepto.Cap2 <> 0 Then
                    myConcepto.Total = myConcepto.Cap2
                ElseIf myConcepto.Cap3 <> 0 Then
                    myConcepto.Total = myConcepto.Cap3
                Else
                    myConcepto.Total = 0.0
                End If
            Else

                ' A fixed 5 percent, with no cap or rate table: a salary of 400 over 15 days gives
                ' 400 × 15 × 0.05 = 300.
                myConcepto.Total = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * 0.05


            End If


        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prorates the table's yearly bonus days for the worker's type and seniority over the counted
    ''' days, using the daily salary rather than the integrated one, unless a capture replaces the
    ''' result.
    ''' </summary>
    Public Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO = mCONCEPTOS("PROAG")
            Dim DiasVig As Integer = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            Dim DiasVac As Integer = CInt(mCONCEPTOS("DVAC").Total)
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer

            Dim DiasHav As Integer = CInt(mConceptos("DPEND").Total)


            DiasInca = CInt(mConceptos("DINCAP").Total)
            DiasMedico = CInt(mConceptos("DIASM").Total)
            DiasSusp = CInt(mConceptos("DIAST").Total)
            DiasAus = CInt(mConceptos("DAUS").Total)


            ' Same capture order as the other provisions: the first non-zero of Cap1, Cap2 and
            ' Cap3, otherwise 0.
            If myConcepto.Capturado Then
                If myConcepto.Cap1 <> 0 Then
                    myConcepto.Total = myConcepto.Cap1
                ElseIf myConcepto.Cap2 <> 0 Then
                    myConcepto.Total = myConcepto.Cap2
                ElseIf myConcepto.Cap3 <> 0 Then
                    myConcepto.Total = myConcepto.Cap3
                Else
                    myConcepto.Total = 0.0
                End If
            Else
                Dim dias_de_aguinaldo As Integer
                Dim valor_a_multiplicar As Double
                Dim myDataRow() As DataRow
                ' Seniority counts full years worked: the year count drops by one when the
                ' anniversary falls after the period end, so a December hire with a period ending
                ' the next January gets seniority 1. The +1 makes the first year look up
                ' antiguedad 1.
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Matches on the trimmed worker type and the seniority, and only the first
                ' matching row is used. With no match, valor_a_multiplicar stays 0 and the
                ' provision becomes 0 instead of keeping its previous total.
                myDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If myDataRow.Length > 0 Then
                    dias_de_aguinaldo = myDataRow(0)("dias_aguinaldo")
                    ' The / operator divides in floating point, so 15 / 365 is not truncated to 0.
                    ' With 15 bonus days, 15 counted days and a daily salary of 200, the result is
                    ' 15 / 365 × 15 × 200 ≈ 123.29.
                    valor_a_multiplicar = dias_de_aguinaldo / 365 * (DiasVig + DiasVac + DiasHav) * mTRABAJADOR.SueldoDiario
                End If
                myConcepto.Total = valor_a_multiplicar
            End If


        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as c_PROAG_ProvisionAguinaldo, but it reads and writes the AGUI concept.
    ''' The two formulas are separate copies, so a change to one is not picked up by the other.
    ''' </summary>
    Public Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO = mCONCEPTOS("AGUI")
            Dim DiasVig As Integer = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            Dim DiasVac As Integer = CInt(mCONCEPTOS("DVAC").Total)
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer

            Dim DiasHav As Integer = CInt(mConceptos("DPEND").Total)


            DiasInca = CInt(mConceptos("DINCAP").Total)
            DiasMedico = CInt(mConceptos("DIASM").Total)
            DiasSusp = CInt(mConceptos("DIAST").Total)
            DiasAus = CInt(mConceptos("DAUS").Total)


            If myConcepto.Capturado Then
                If myConcepto.Cap1 <> 0 Then
                    myConcepto.Total = myConcepto.Cap1
                ElseIf myConcepto.Cap2 <> 0 Then
                    myConcepto.Total = myConcepto.Cap2
                ElseIf myConcepto.Cap3 <> 0 Then
                    myConcepto.Total = myConcepto.Cap3
                Else
                    myConcepto.Total = 0.0
                End If
            Else

                Dim dias_de_aguinaldo As Integer
                Dim valor_a_multiplicar As Double
                Dim myDataRow() As DataRow
                ' Seniority is counted as in the PROAG routine, including the +1, so both routines
                ' look up the same table row.
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                myDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If myDataRow.Length > 0 Then
                    dias_de_aguinaldo = myDataRow(0)("dias_aguinaldo")
                    valor_a_multiplicar = dias_de_aguinaldo / 365 * (DiasVig + DiasVac + DiasHav) * mTRABAJADOR.SueldoDiario
                End If
                ' If no table row matched, AGUI is set to 0.
                myConcepto.Total = valor_a_multiplicar

            End If

        Catch ex As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prorates the table's vacation days for the worker's type and seniority over the counted days
    ''' at the daily salary, unless a capture replaces the result.
    ''' </summary>
    Public Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO = mCONCEPTOS("PVAC")
            Dim DiasVig As Integer = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            Dim DiasVac As Integer = CInt(mCONCEPTOS("DVAC").Total)
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer

            Dim DiasHav As Integer = CInt(mConceptos("DPEND").Total)


            DiasInca = CInt(mConceptos("DINCAP").Total)
            DiasMedico = CInt(mConceptos("DIASM").Total)
            DiasSusp = CInt(mConceptos("DIAST").Total)
            DiasAus = CInt(mConceptos("DAUS").Total)


            If myConcepto.Capturado Then
                If myConcepto.Cap1 <> 0 Then
                    myConcepto.Total = myConcepto.Cap1
                ElseIf myConcepto.Cap2 <> 0 Then
                    myConcepto.Total = myConcepto.Cap2
                ElseIf myConcepto.Cap3 <> 0 Then
                    myConcepto.Total = myConcepto.Cap3
                Else
                    myConcepto.Total = 0.0
                End If
            Else
                Dim dias_de_vacaciones As Integer
                Dim valor_a_multiplicar As Double
                Dim myDataRow() As DataRow
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                myDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If myDataRow.Length > 0 Then
                    dias_de_vacaciones = myDataRow(0)("dias_vacaciones")
                    ' With 12 vacation days, 15 counted days and a daily salary of 200, the result
                    ' is 12 / 365 × 15 × 200 ≈ 98.63.
                    valor_a_multiplicar = dias_de_vacaciones / 365 * (DiasVig + DiasVac + DiasHav) * mTRABAJADOR.SueldoDiario
                End If
                myConcepto.Total = valor_a_multiplicar
            End If


        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like the vacation provision, then applies the premium percentage from the same table
    ''' row.
    ''' </summary>
    Public Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO = mCONCEPTOS("PROPV")
            Dim DiasVig As Integer = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            Dim DiasVac As Integer = CInt(mCONCEPTOS("DVAC").Total)
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer

            Dim DiasHav As Integer = CInt(mConceptos("DPEND").Total)


            DiasInca = CInt(mConceptos("DINCAP").Total)
            DiasMedico = CInt(mConceptos("DIASM").Total)
            DiasSusp = CInt(mConceptos("DIAST").Total)
            DiasAus = CInt(mConceptos("DAUS").Total)


            If myConcepto.Capturado Then
                If myConcepto.Cap1 <> 0 Then
                    myConcepto.Total = myConcepto.Cap1
                ElseIf myConcepto.Cap2 <> 0 Then
                    myConcepto.Total = myConcepto.Cap2
                ElseIf myConcepto.Cap3 <> 0 Then
                    myConcepto.Total = myConcepto.Cap3
                Else
                    myConcepto.Total = 0.0
                End If
            Else

                Dim dias_de_vacaciones As Integer
                Dim porcentaje_prima As Double
                Dim valor_a_multiplicar As Double
                Dim myDataRow() As DataRow
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                myDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If myDataRow.Length > 0 Then
                    dias_de_vacaciones = myDataRow(0)("dias_vacaciones")
                    porcentaje_prima = myDataRow(0)("porcentaje_prima")
                    ' With 12 vacation days, 15 counted days, a daily salary of 200 and a premium
                    ' of 25, the result is 98.63 × 0.25 ≈ 24.66. A row whose porcentaje_prima is 0
                    ' gives 0.
                    valor_a_multiplicar = dias_de_vacaciones / 365 * (DiasVig + DiasVac + DiasHav) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                End If
                myConcepto.Total = valor_a_multiplicar

            End If


        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets SAR from the capture order or, when nothing is captured, as a flat 2 percent of the
    ''' integrated salary over the counted days: 400 × 15 × 0.02 = 120.
    ''' </summary>
    Public Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO = mCONCEPTOS("SAR")
            Dim DiasVig As Integer = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total)
            Dim DiasVac As Integer = CInt(mCONCEPTOS("DVAC").Total)
            Dim DiasInca As Integer
            Dim DiasMedico As Integer
            Dim DiasSusp As Integer
            Dim DiasAus As Integer

            Dim DiasHav As Integer = CInt(mConceptos("DPEND").Total)


            DiasInca = CInt(mConceptos("DINCAP").Total)
            DiasMedico = CInt(mConceptos("DIASM").Total)
            DiasSusp = CInt(mConceptos("DIAST").Total)
            DiasAus = CInt(mConceptos("DAUS").Total)

            If myConcepto.Capturado Then
                If myConcepto.Cap1 <> 0 Then
                    myConcepto.Total = myConcepto.Cap1
                ElseIf myConcepto.Cap2 <> 0 Then
                    myConcepto.Total = myConcepto.Cap2
                ElseIf myConcepto.Cap3 <> 0 Then
                    myConcepto.Total = myConcepto.Cap3

                Else
                    myConcepto.Total = 0.0
                End If
            Else
                myConcepto.Total = mTRABAJADOR.SueldoIntegrado * (DiasVig + DiasVac + DiasHav) * 0.02
            End If


        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Totals perception concepts into PERC and adjustment perceptions into NOGR from the totals as
    ''' they stand, so it must run after every concept it sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO
            ' Both accumulators are reset first so that a repeated run does not add onto the
            ' previous result.
            mConceptos("PERC").Total = 0.0
            mConceptos("NOGR").Total = 0.0
            For Each myConcepto In mCONCEPTOS
                If myConcepto.TipoConcepto.Trim = "P" And myConcepto.Totaliza Then
                    mConceptos("PERC").Total += myConcepto.Total
                End If
                ' NOGR takes type "P" concepts whose ClaseCon is "AJUSTE" whether or not Totaliza
                ' is set, so an adjustment with Totaliza set counts in both PERC and NOGR.
                If myConcepto.TipoConcepto.Trim = "P" And myConcepto.ClaseCon.Trim = "AJUSTE" Then
                    mConceptos("NOGR").Total += myConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU to 0 and adds every type "D" concept with Totaliza set. It must run before the
    ''' payment routines, which subtract DEDU from PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim myConcepto As CLS_CONCEPTO
            mConceptos("DEDU").Total = 0.0
            For Each myConcepto In mCONCEPTOS
                If myConcepto.TipoConcepto.Trim = "D" And myConcepto.Totaliza Then
                    mConceptos("DEDU").Total += myConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets CHEQ to the net pay PERC − DEDU for card or cheque payment, unless the concept is
    ''' captured. It is the only routine in this class declared Overridable.
    ''' </summary>
    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ' Reached only when all three captures are 0, so it assigns 0.
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' The payment type is trimmed and upper-cased, so "cheque " also matches. For
                    ' any other type CHEQ keeps whatever total it already had.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        With mCONCEPTOS
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End With
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment, sets CHEQ1 to PERC minus the totals of concepts 51, 59, 65 and
    ''' REDO instead of the full DEDU. There is no capture check, and other payment types leave
    ''' CHEQ1 unchanged. For example, PERC 10,000 with those four at 800, 200, 0 and 500 gives
    ''' 8,500.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If



        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors the CHEQ routine for cash payment: a capture takes precedence; otherwise TOTA
    ''' becomes PERC − DEDU, but only when the trimmed, upper-cased payment type is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        With mCONCEPTOS
                            .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End With
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts the net pay into exactly one of TARJ, CHEQ or TOTA according to the payment type,
    ''' ignoring any captures.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERI As CLS_PERIODO = mPERIODO
                ' The net pay is read before the three totals are cleared and depends only on PERC
                ' and DEDU.
                Dim mTOTAL As Double = CDbl(.Item("PERC").Total - .Item("DEDU").Total)
                ' All three totals are cleared first, so an unrecognised payment type leaves all
                ' of them at 0. Running this after the CHEQ or TOTA routines replaces their
                ' results, including captured ones. For example, PERC 10,000 and DEDU 1,500 with
                ' type "Tarjeta" give TARJ 8,500, CHEQ 0 and TOTA 0.
                .Item("CHEQ").Total = 0.0
                .Item("TOTA").Total = 0.0
                .Item("TARJ").Total = 0.0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTOTAL
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

End Class
