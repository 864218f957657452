' Computes the withholding-tax concepts of a payroll run by reading and writing entries of a
' shared concept collection keyed by short codes such as "PGR1", "IMP1", "51", "51A" and "51B".
' The main routine projects the period's taxable amount to a month and looks up three tax tables.
' It prorates tax, subsidy and credit back to the period's days and splits the net into a payable
' amount ("51") or a negative balance ("51A"). Other routines add the extra tax on amounts handled
' by rule 86 or 79, apply captured overrides, consume saved balances, or compute fixed-rate
' honorarium tax and VAT. Several routines read totals that others write, for example "51F" reads
' "51J", so the calling order decides the results. Each routine catches its own errors, shows them
' in a message box and returns Nothing.
Option Strict Off
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "IMPUESTOS"

    ''' <summary>
    ''' Computes the period's income tax. It projects PGR1 to a monthly amount, taxes it with table
    ''' 113, and computes the subsidy from table 114 and the fixed credit from table 115. Each
    ''' monthly figure is scaled back by TotalDias / DiasProyecta. Captured values can replace PGR1,
    ''' IMP1, CRED, 51 and 51A along the way, and every intermediate is stored in the shared
    ''' collection rather than returned.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_51_ISPT_SA_
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strsql As String
            Dim dt As DataTable

            Dim LimInferior, CuotaFija, PctSobre, SueldoMensual, ISPT, ISPTCausado As Double
            Dim LimInferior_Sub, CuotaFija_Sub, PctSobre_Sub, Subsidio, ISPTSubNeto As Double
            Dim CreditoSS_Fija, CreditoSS As Double
            Dim ISPTPagar As Double
            Dim DiasPeriodo, TotalDias As Double
            ' PASAR A MODULO GLOBAL
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            ' The parameter value read above is replaced here, so the month projection and every
            ' proration below use 30.4166 days per month.
            DiasProyecta = 30.4166

            'DIAS DEL PERIODO + PENDIENTE
            TotalDias = oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total
            ' Example: a PGR1 of 5,000 over 15 days gives 5,000 / 15 * 30.4166 = 10,138.87 a
            ' month. With zero days the Double division would yield Infinity or NaN instead of
            ' raising, so the projection is taken as zero in that case.
            SueldoMensual = (oCONCEPTOS("PGR1").Total / TotalDias) * DiasProyecta
            ' A capture in PGR1 replaces its Total before the projection is recomputed; Cap1 wins
            ' over Cap2 and Cap2 over Cap3. Because this writes into the shared PGR1 concept, any
            ' routine that reads PGR1 afterwards sees the captured base.
            If oCONCEPTOS("PGR1").Cap1 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                SueldoMensual = (oCONCEPTOS("PGR1").Total / TotalDias) * DiasProyecta
            ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                SueldoMensual = (oCONCEPTOS("PGR1").Total / TotalDias) * DiasProyecta
            ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                SueldoMensual = (oCONCEPTOS("PGR1").Total / TotalDias) * DiasProyecta
            End If
            If TotalDias = 0 Then SueldoMensual = 0

            Dim oIMPUESTOS113 As CLS_TABLAS_IMPUESTOS
            Dim oIMPUESTOS114 As CLS_TABLAS_IMPUESTOS
            Dim oIMPUESTOS115 As CLS_TABLAS_IMPUESTOS


            ' All three lookups are keyed by the same monthly projection: 113 supplies the tax
            ' bracket, 114 the subsidy bracket and 115 the fixed credit.
            oIMPUESTOS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoMensual)
            oIMPUESTOS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoMensual)
            oIMPUESTOS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoMensual)

            LimInferior = oIMPUESTOS113.LimiteInferior
            CuotaFija = oIMPUESTOS113.CuotaFija
            PctSobre = oIMPUESTOS113.Excedente / 100

            ' Example with illustrative bracket values: a monthly 10,138.87 in a bracket with
            ' lower limit 10,000, fixed fee 1,000 and 20 percent on the excess gives 138.87 * 0.20
            ' + 1,000 = 1,027.77.
            ISPT = (SueldoMensual - LimInferior) * PctSobre + CuotaFija

            ' Scales the monthly tax back to the period: 1,027.77 / 30.4166 * 15 days is about
            ' 506.85.
            oCONCEPTOS("IMP1").Total = (ISPT / DiasProyecta) * TotalDias

            ' A nonzero capture overrides the computed tax only when IMP1 is flagged as captured;
            ' if all three captures are zero, the computed value stays.
            If oCONCEPTOS("IMP1").Capturado Then
                If oCONCEPTOS("IMP1").Cap1 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                ElseIf oCONCEPTOS("IMP1").Cap2 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
                ElseIf oCONCEPTOS("IMP1").Cap3 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3
                End If
            End If

            LimInferior_Sub = oIMPUESTOS114.LimiteInferior
            CuotaFija_Sub = oIMPUESTOS114.CuotaFija
            PctSobre_Sub = oIMPUESTOS114.Excedente / 100

            ' The excess over the subsidy limit is multiplied by both the tax-table rate PctSobre
            ' and the subsidy-table rate. The fixed subsidy fee is added next, and the global
            ' factor is applied last.
            Subsidio = ((SueldoMensual - LimInferior_Sub) * PctSobre * PctSobre_Sub + CuotaFija_Sub) * gPARAMS02.FactorSubcidio

            oCONCEPTOS("SUBS").Total = (Subsidio / DiasProyecta) * TotalDias
            ' SUBN holds the part of the unfactored subsidy that the factor leaves out, prorated
            ' like SUBS. With a factor of 1 it is zero; with 0.8 it is one fifth of the unfactored
            ' amount.
            oCONCEPTOS("SUBN").Total = (((SueldoMensual - LimInferior_Sub) * PctSobre * PctSobre_Sub + CuotaFija_Sub) - Subsidio) / DiasProyecta * TotalDias

            CreditoSS_Fija = oIMPUESTOS115.CuotaFija
            ' CRED uses only the fixed fee of table 115, prorated to the period's days. Unlike
            ' IMP1, its captures below apply without checking Capturado.
            oCONCEPTOS("CRED").Total = (CreditoSS_Fija / DiasProyecta) * TotalDias

            If oCONCEPTOS("CRED").Cap1 <> 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            ElseIf oCONCEPTOS("CRED").Cap2 <> 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap2
            ElseIf oCONCEPTOS("CRED").Cap3 <> 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap3
            End If

            ' The net is read from the concept totals rather than the local monthly figures, so
            ' any captured IMP1 or CRED override is included.
            ISPTPagar = oCONCEPTOS("IMP1").Total - (oCONCEPTOS("SUBS").Total + oCONCEPTOS("CRED").Total)

            ' Example: IMP1 506.85, SUBS 100 and CRED 50 leave 356.85 in 51 and 0 in 51A. If SUBS
            ' and CRED totalled 600 instead, 51 is 0 and 51A keeps the negative -93.15.
            If ISPTPagar > 0 Then
                oCONCEPTOS("51").Total = ISPTPagar
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = ISPTPagar
            End If

            ' Captured overrides are applied after the split, so a captured 51 does not reset 51A.
            ' The 51A captures below apply even when 51A is not flagged as captured.
            If oCONCEPTOS("51").Capturado Then
                If oCONCEPTOS("51").Cap1 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
                End If
            End If

            If oCONCEPTOS("51A").Cap1 <> 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
            ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' The message carries the worker's key. Totals written before the failing step stay in
            ' the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each of concepts 30, 08A, 21 and 29 whose Reglamento is 86, estimates the extra tax the
    ''' amount causes. The amount is spread over a 30-day month and added to the monthly salary. The
    ''' tax on that sum minus the tax on the salary alone, divided by the monthly share, gives a
    ''' marginal rate. That rate times the whole amount is the extra tax, and the four results are
    ''' summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Provision As Double
            Dim DiasPeriodo As Integer
            Dim SueldoDiario As Double

            Dim IMPI, IMPF, IMPF2 As CLS_IMPUESTOS
            Dim VarIMP As Double
            Dim DifISPT As Double
            Dim FactorIMP As Double
            Dim DifIMP As Double
            Dim Ispt5110 As Double = 0
            Dim Ispt5210 As Double = 0
            Dim Ispt5420 As Double = 0
            Dim Ispt5020 As Double = 0

            IMPI = New CLS_IMPUESTOS : IMPF = New CLS_IMPUESTOS : IMPF2 = New CLS_IMPUESTOS

            'Compruebo si hay que calcular Prov de Aguinaldo por Reglamento 086
            DiasPeriodo = 30
            ' Despite its name, SueldoDiario holds the 30-day monthly salary here. It is the base
            ' that IMPI taxes alone and the base of every comparison below.
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasPeriodo

            ' IMPI is computed once and serves as the reference tax for all four concepts.
            IMPI.CalculoReglamento113SinSubsEmp_(SueldoDiario)

            If oCONCEPTOS("30").Reglamento = 86 Then

                'Si el usuario ha capturado la provisión de aguinaldo que la breinge
                If oCONCEPTOS("51B").Capturado Then
                    ' When 51B is captured, its final Total is set to Cap1 at the end regardless,
                    ' so this value does not reach the total.
                    Ispt5110 = oCONCEPTOS("51B").Cap1
                Else
                    ' Only the non-exempt part of concept 30 (its Total minus EX30) is
                    ' provisioned.
                    Provision = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total
                    ' Example: a provision of 7,300 adds 7,300 / 365 * 30 = 600 to the month. If
                    ' the month's tax rises by 120, the factor is 0.2 and the extra tax is 7,300 *
                    ' 0.2 = 1,460.
                    VarIMP = (Provision / 365) * DiasPeriodo
                    DifIMP = SueldoDiario + VarIMP

                    IMPF.CalculoReglamento113SinSubsEmp_(DifIMP)

                    DifISPT = IMPF.ISPT - IMPI.ISPT

                    ' A zero provision makes VarIMP zero, so this guard avoids dividing by it and
                    ' sets the part to zero.
                    If VarIMP <> 0 Then
                        FactorIMP = DifISPT / VarIMP
                        Ispt5110 = Provision * FactorIMP
                    Else
                        Ispt5110 = 0
                    End If
                    'SE CAMBIA PARA QUE LA BASE DE BENEFICIOS Y PRESTACIONES NO ESTE MAL CALCULADA
                    ' SIEMPRE Y CUANDO DEL LADO DEL PATRON HAYA TRABAJADORES SUBCONTRATADOS
                    If (oCONCEPTOS("890Z").Capturado Or oCONCEPTOS("590Z").Capturado) And (oCONCEPTOS("890Z").Cap1 <> 0 Or oCONCEPTOS("590Z").Cap1 <> 0) Then
                        Ispt5110 = 0
                    End If
                End If
            Else
                Ispt5110 = 0
            End If

            If oCONCEPTOS("08A").Reglamento = 86 Then
                'Calculo el Total de la Participación
                Provision = oCONCEPTOS("08A").Total
                VarIMP = (Provision / 365) * DiasPeriodo

                DifIMP = SueldoDiario + VarIMP

                ' IMPF2 is shared by the 08A, 21 and 29 blocks; its ISPT is read right after each
                ' call, made with that block's amount.
                IMPF2.CalculoReglamento113SinSubsEmp_(DifIMP)

                DifISPT = IMPF2.ISPT - IMPI.ISPT

                If VarIMP <> 0 Then
                    FactorIMP = DifISPT / VarIMP
                    Ispt5020 = Provision * FactorIMP
                Else
                    Ispt5020 = 0
                End If
            Else
                Ispt5020 = 0
            End If

            If oCONCEPTOS("21").Reglamento = 86 Then

                'Calculo el Total de la Prima Vacacional
                Provision = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
                VarIMP = (Provision / 365) * DiasPeriodo

                DifIMP = SueldoDiario + VarIMP

                IMPF2.CalculoReglamento113SinSubsEmp_(DifIMP)

                DifISPT = IMPF2.ISPT - IMPI.ISPT

                If VarIMP <> 0 Then
                    FactorIMP = DifISPT / VarIMP
                    Ispt5210 = Provision * FactorIMP
                Else
                    Ispt5210 = 0
                End If
            Else
                Ispt5210 = 0
            End If

            If oCONCEPTOS("29").Reglamento = 86 Then

                'Calculo el Total de la PTU
                Provision = oCONCEPTOS("29").Total
                VarIMP = (Provision / 365) * DiasPeriodo

                DifIMP = SueldoDiario + VarIMP

                IMPF2.CalculoReglamento113SinSubsEmp_(DifIMP)

                DifISPT = IMPF2.ISPT - IMPI.ISPT

                If VarIMP <> 0 Then
                    FactorIMP = DifISPT / VarIMP
                    Ispt5420 = Provision * FactorIMP
                Else
                    Ispt5420 = 0
                End If
            Else
                Ispt5420 = 0
            End If

            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            Else
                ' The four parts are summed. A negative sum, possible when a concept's exempt
                ' amount exceeds its total, is clamped to zero.
                oCONCEPTOS("51B").Total = Ispt5110 + Ispt5210 + Ispt5420 + Ispt5020
                If oCONCEPTOS("51B").Total < 0 Then oCONCEPTOS("51B").Total = 0
            End If

            'Si es periodo de Especial se solicitó no generar ingresos ni ispt
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' In a period that is special but not special-2, the payable, negative balance,
                ' tax and credit totals are cleared. This overrides what d_51_ISPT_SA_ wrote if
                ' that routine ran earlier.
                oCONCEPTOS("51A").Total = 0
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("IMP1").Total = 0
                oCONCEPTOS("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_RENBERO_031.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C for rule 79 by applying the worker's average monthly tax rate to the PGR3 base,
    ''' unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            oCONCEPTO = mCONCEPTOS("51C")
            Dim oIMPI As New CLS_IMPUESTOS
            Dim Fac_Ispt_Ret As Double = 0
            Dim DiasPeriodo As Integer
            Dim SueldoDiario As Double
            Dim BaseIspt As Double
            Dim TasaIspt As Double

            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    ' A captured concept whose three captures are all zero is set to zero rather
                    ' than computed.
                    oCONCEPTO.Total = 0
                End If
            Else
                ' The month's calendar length is used, so a February start gives 28. With a daily
                ' salary of 500, the base is 14,000.
                DiasPeriodo = System.DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                SueldoDiario = mTRABAJADOR.SueldoDiario * DiasPeriodo

                oIMPI.CalculoReglamento113SinSubsEmp_(SueldoDiario)
                ' Fac_Ispt_Ret is the average rate: a tax of 1,400 on 14,000 gives 0.10, so a PGR3
                ' base of 3,000 yields 300.
                Fac_Ispt_Ret = oIMPI.ISPT / SueldoDiario

                '/// PGR3 = SBC - 01A
                '/// donde: SBC = (FALT + DNOM)*SD
                BaseIspt = mCONCEPTOS("PGR3").Total
                TasaIspt = BaseIspt * Fac_Ispt_Ret

                ' A negative base yields a negative amount. Its magnitude goes to concept 800 and
                ' 51C stays zero; 800 is written only on this path.
                If TasaIspt < 0 Then
                    '
                    ' Si es negativo, se pasa como base negativa al subsidio
                    '
                    mCONCEPTOS("800").Total = TasaIspt * -1
                    oCONCEPTO.Total = 0
                Else
                    oCONCEPTO.Total = TasaIspt
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D. A negative Cap1 goes to 890Z as a positive
    ''' amount (-250 gives 250), and a positive Cap1 goes to 590Z. Then all of 51D's captures,
    ''' total, exempt amount and flag are cleared, so each capture is used only once.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            oCONCEPTO = mCONCEPTOS("51D")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    If oCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = oCONCEPTO.Cap1 * -1
                    ElseIf oCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = oCONCEPTO.Cap1
                    End If
                End If
                ' NO QUISIERON QUE SE DEJARA EL VALOR QUE CAPTURABAN
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the first nonzero capture of 51B into its Total without checking Capturado. With no
    ''' capture, whatever total other routines wrote, such as the rule 86 sum, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_51B_AJUSTE_ISPT_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51B").Cap1 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            ElseIf oCONCEPTOS("51B").Cap2 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap2
            ElseIf oCONCEPTOS("51B").Cap3 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, each saved balance for 51C adds to the 51C total. It adds the scheduled
    ''' discount when the balance exceeds it, otherwise the remaining balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object 'Implements I_FORMULARIO.d_51C_AJUSTE_CREDITO_
        Try
            Dim oSALDO As CLS_SALDOS
            Dim Excedente As Double

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' A Nothing collection skips the loop and leaves 51C unchanged.
                If mSALDOS IsNot Nothing Then
                    For Each oSALDO In mSALDOS
                        If oSALDO.ClaveConcepto = "51C" Then
                            ' Example: balance 1,000 and discount 300 leave an excess of 700, so
                            ' 300 is added and 700 remains. A balance of 200 with a discount of
                            ' 300 adds 200 and leaves 0.
                            Excedente = oSALDO.Saldo - oSALDO.Descuento

                            ' Total accumulates with += onto whatever 51C already held, while
                            ' Saldo is overwritten. With several matching entries, only the last
                            ' one's remainder is stored.
                            mCONCEPTOS("51C").Total += IIf((Excedente > 0), oSALDO.Descuento, oSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf((Excedente > 0), Excedente, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule used for 51B to 51E, again without checking
    ''' Capturado.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51E_ComplementoSubsidioEmpleo
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51E").Cap1 <> 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap1
            ElseIf oCONCEPTOS("51E").Cap2 <> 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap2
            ElseIf oCONCEPTOS("51E").Cap3 <> 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 only and ignores Cap2 and Cap3. Exento and Gravado are zeroed
    ''' whether or not it is captured, so 51B never adds to exempt or taxable amounts.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51B_ISR_RLISR_ART_148142_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            End If
            oCONCEPTOS("51B").Exento = 0
            oCONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51C is also written by the rule 79 and credit routines. This one replaces the total only
    ''' when 51C is captured and otherwise keeps their result.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51C_ISR_INDEM_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51C").Capturado Then
                oCONCEPTOS("51C").Total = oCONCEPTOS("51C").Cap1
            End If
            oCONCEPTOS("51C").Exento = 0
            oCONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Because d_51D_AjusteAnualIspt clears the flag after using a capture, running it first leaves
    ''' this routine with nothing to copy.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51D_ISR_AJUSTE_ANUAL_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51D").Capturado Then
                oCONCEPTOS("51D").Total = oCONCEPTOS("51D").Cap1
            End If
            oCONCEPTOS("51D").Exento = 0
            oCONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_51E_ComplementoSubsidioEmpleo also sets 51E, from the first nonzero of three captures.
    ''' This routine uses only Cap1, and only when the flag is set.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51E").Capturado Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap1
            End If
            oCONCEPTOS("51E").Exento = 0
            oCONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds a flat 10 percent of 01A's total: a taxable 12,000 gives 1,200 in 51G. This
    ''' routine applies no capture override.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51G_ISR_HONORARIOS_
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim strsql As String
            Dim dt As DataTable

            Dim LimInferior, CuotaFija, PctSobre As Double
            Dim LimInferior_Sub, CuotaFija_Sub, PctSobre_Sub As Double
            Dim Sueldo, ISPT, ISPTCausado As Double

            Dim oIMPUESTOS113 As CLS_TABLAS_IMPUESTOS
            Dim oIMPUESTOS114 As CLS_TABLAS_IMPUESTOS
            Dim oIMPUESTOS115 As CLS_TABLAS_IMPUESTOS

            Dim TipoRet As Double
            Dim IngresoSujeto, RetHoras, SueldoDia As Double
            Dim BaseRetISR As Double

            BaseRetISR = mCONCEPTOS("01A").Total            'Lo Gravado del Trabajador
            Dim TotalGravado As Double = 0

            TipoRet = 0.1
            TotalGravado = BaseRetISR * TipoRet
            mCONCEPTOS("51G").Total = TotalGravado


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-then-zero pattern for 51H: Cap1 when captured, and exempt and taxable
    ''' amounts cleared in every case.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51H_ISR_RET_HON_ASIMILABL_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51H").Capturado Then
                oCONCEPTOS("51H").Total = oCONCEPTOS("51H").Cap1
            End If
            oCONCEPTOS("51H").Exento = 0
            oCONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same pattern for 51I; an uncaptured 51I keeps the total that is already stored.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51I").Capturado Then
                oCONCEPTOS("51I").Total = oCONCEPTOS("51I").Cap1
            End If
            oCONCEPTOS("51I").Exento = 0
            oCONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51J is 16 percent of 01A stored as a negative amount: a 01A of 12,000
    ''' gives -1,920.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51J_IVA_CAUSADO_HONORARIOS_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51J").Capturado Then
                oCONCEPTOS("51J").Total = oCONCEPTOS("51J").Cap1
            Else
                oCONCEPTOS("51J").Total = oCONCEPTOS("01A").Total * 0.16 * -1
            End If
            oCONCEPTOS("51J").Exento = 0
            oCONCEPTOS("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51F is two thirds of 51J with the sign flipped: a 51J of -1,920 gives
    ''' 1,280. So 51J must be computed before this routine runs.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_51F_IVA_RETENIDO_
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51F").Capturado Then
                oCONCEPTOS("51F").Total = oCONCEPTOS("51F").Cap1
            Else
                oCONCEPTOS("51F").Total = (oCONCEPTOS("51J").Total / 3 * 2) * -1
            End If
            oCONCEPTOS("51F").Exento = 0
            oCONCEPTOS("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
