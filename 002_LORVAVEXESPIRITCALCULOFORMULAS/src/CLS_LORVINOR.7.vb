' Computes the payroll deductions for one employee and period, writing the result into the Total
' of a concept looked up by its code string in the period's concept collection. Captured values
' (Cap1, Cap2, Cap3) usually take precedence over the formula, and formulas read shared globals
' such as gPARAMS02 and the gdt data tables. Several formulas read totals of other concepts, such
' as day counts DVIG, DPEND, SEPD and DAUS, perceptions PERC, or credit 56, so those must already
' hold this period's values when the formulas run. Every function catches its own exceptions,
' shows the message and leaves the concept with whatever Total it had reached.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 56, the housing credit deduction, either from a captured amount or from the
    ''' employee's credit type (1 to 4) and the days counted for the period; for any other credit
    ''' type the Total is left untouched.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim MesPeriodo As CLS_PERIODO = mPERIODO
            Dim ANTERIORES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim DiasBimestre As Double
            Dim DiasMes As Double = System.DateTime.DaysInMonth(MesPeriodo.FechaInicial.Year, MesPeriodo.FechaInicial.Month)

            Dim CreditoMensual As Double
            Dim CreditoCRC As Double
            Dim diasmaximo As Double
            Dim DescuentoNuevoSalario As Double
            Dim dt() As System.Data.DataRow
            Dim SMMAsalario As Double
            Dim AportacionBd As Double

            Dim Criterio As String

            Dim CREDITO_INFONAVIT As CLS_CONCEPTO = mCONCEPTOS("56")

            ' A captured concept takes the first non-zero of Cap1, Cap2, Cap3 in that order, and
            ' becomes 0 when all three are zero, skipping the formula entirely.
            If CREDITO_INFONAVIT.Capturado Then
                If CREDITO_INFONAVIT.Cap1 <> 0 Then
                    CREDITO_INFONAVIT.Total = CREDITO_INFONAVIT.Cap1
                ElseIf CREDITO_INFONAVIT.Cap2 <> 0 Then
                    CREDITO_INFONAVIT.Total = CREDITO_INFONAVIT.Cap2
                ElseIf CREDITO_INFONAVIT.Cap3 <> 0 Then
                    CREDITO_INFONAVIT.Total = CREDITO_INFONAVIT.Cap3
                Else
                    CREDITO_INFONAVIT.Total = 0
                End If
            Else
                ' A Tipo_mov_infonavit of 1 forces the deduction to 0 (see the outer Else).
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                        'Si el  Tipo de Calculo es de considerar los Transitorios, y el Trabajador es transitorio, se utiliza la propocion para la cuenta de Dias de credito
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In the proportional mode the starting day count comes from the
                            ' employee record, and then one day is removed per absence row and per
                            ' incapacity row from the credit start date up to the period's end
                            ' date.
                            DiasBimestre = mTRABAJADOR.DiasCalculoInfonavit 'SE OBTIENE DE LOS DIAS TRABADOS DESDE QUE INICIO EL CREDITO DEL TRABAJADOR

                            'Busca las faltas del Periodo y las resta de los dias de Credito 

                            Criterio = "(cve146='" + TRABAJADOR.Clave.Trim + "') and (fha194>='" + Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(MesPeriodo.FechaFinal, "dd/MM/yyyy") + "') and (tipo IN ('F','O','P','R','S'))"
                            dt = gdtFALTAS.Select(Criterio)

                            Dim cantidad As Integer = dt.Length

                            'Busca las incapacidades del Periodo y las resta de los dias de Credito 
                            Criterio = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and (FECHA>='" + Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(MesPeriodo.FechaFinal, "dd/MM/yyyy") + "') and (tipo in ('I','M','T'))"
                            dt = gdtINCAPACIDADES.Select(Criterio)

                            cantidad += dt.Length

                            DiasBimestre -= cantidad
                            ' The day count is floored at zero so a long absence history cannot
                            ' produce a negative deduction.
                            If DiasBimestre <= 0 Then DiasBimestre = 0
                        Else
                            ' Outside proportional mode, the days are the sum of this period's
                            ' DVIG, DVAC, DIASC, DPEND and SEPD totals minus DAUS, with no floor
                            ' at zero.
                            DiasBimestre = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasBimestre -= mCONCEPTOS("DAUS").Total
                        End If
                        ' diasmaximo caps the monthly amount CreditoMensual computed in each
                        ' credit type branch below.
                        diasmaximo = mTRABAJADOR.DiasTopeInfonavit
                       ' Types 1 and 4 charge a percentage of the integrated salary per counted
                       ' day.
                       If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'Viv Conv VSMGV y CSMGV

                            ' Credits granted on or before the fixed cutoff date get their
                            ' percentage from the discount table, looked up by the salary
                            ' expressed as a multiple of the minimum salary; later credits use
                            ' ValorCredito directly as the percentage.
                            If TRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                SMMAsalario = GetSalarioMinimo_(TRABAJADOR, MesPeriodo)

                                'cuando se otorgo el infonavit La Empresa
                                'calculaba el descuento y cobraba dependiendo del
                                'salario , pero El sistema actualmente toma el salario Actual del trabajador

                                DescuentoNuevoSalario = mTRABAJADOR.SueldoIntegrado / SMMAsalario


                                'DATOS DE DECTO POR BIMESTRE 
                                dt = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & DescuentoNuevoSalario & " AND Rango_superior >= " & DescuentoNuevoSalario)

                                ' If no range matches, AportacionBd stays 0 and the deduction
                                ' computed below becomes 0.
                                If dt.Length > 0 Then

                                    'AQUI YA OBTUVE EL RANGO DENTRO DEL CUAL SE ENCUENTRA EL SALARIO DEL TRABAJADOR
                                    'POR LO QUE PASO EL % DE DESCUENTO A FACTOR.

                                    If TRABAJADOR.ValorCredito = 20 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the table column
                                        ' of that name; any other value is used as the percentage
                                        ' itself.
                                        AportacionBd = dt(0)("20%")
                                    ElseIf TRABAJADOR.ValorCredito = 25 Then
                                        AportacionBd = dt(0)("25%")
                                    ElseIf TRABAJADOR.ValorCredito = 30 Then
                                        AportacionBd = dt(0)("30%")
                                    Else
                                        AportacionBd = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                AportacionBd = mTRABAJADOR.ValorCredito
                            End If

                            'AQUI EN ESTE MOMENTO YA SE TIENE EL FACTOR UE SE APLICARA EN ESTE CALCULO
                            CREDITO_INFONAVIT.Total = AportacionBd * (mTRABAJADOR.SueldoIntegrado * DiasBimestre) / 100

                            'Evalua si el trabajador pagaba mas de lo que habia , 
                            'debido a que se estaba pagando por Decreto (sin domingos)
                            'o si se estaban considerando vacaciones para el cobro.
                            'En ese caso el sueldo mensual es mayor que el total del mes
                            CreditoMensual = mTRABAJADOR.SueldoIntegrado * diasmaximo * (AportacionBd / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a monthly amount and always charges 15
                            ' days, whatever DiasBimestre is; a ValorCredito of 900 gives 900 / 30
                            ' * 15 = 450.
                            CREDITO_INFONAVIT.Total = mTRABAJADOR.ValorCredito / 30 * 15

                            CreditoMensual = mTRABAJADOR.ValorCredito
                            ' CreditoMensual is the daily amount times the day cap, e.g. 900 / 30
                            ' * 30 = 900.
                            CreditoMensual = (CreditoMensual / 30) * diasmaximo
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 treats ValorCredito as a number of minimum salaries per month
                            ' and charges it per counted day.
                            SMMAsalario = gPARAMS02.SalarioMinimoDf
                            ' Example: minimum salary 100, ValorCredito 15 and 15 days give 100 *
                            ' 15 / 30 * 15 = 750.
                            CREDITO_INFONAVIT.Total = ((SMMAsalario * mTRABAJADOR.ValorCredito)) / 30 * DiasBimestre
                            CreditoMensual = (SMMAsalario * mTRABAJADOR.ValorCredito)
                            CreditoMensual = (CreditoMensual / 30) * diasmaximo

                            ' Only in the last period of the month, and only once prior plus
                            ' current DVIG and SEPD days reach 30, is the month topped up to the
                            ' full monthly amount.
                            If MesPeriodo.IsMesFin Then
                                If (ANTERIORES("DVIG").AcumuladoMensual + ANTERIORES("SEPD").AcumuladoMensual + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total >= 30) Then

                                    If CREDITO_INFONAVIT.Total > 0 Then
                                        ' The shortfall is the monthly amount minus what was
                                        ' already charged this month plus this period's charge.
                                        ' Example: monthly 1500, prior 700 and current 750 give
                                        ' 50.
                                        CreditoCRC = CreditoMensual - (ANTERIORES("56").AcumuladoMensual + CREDITO_INFONAVIT.Total)
                                        If CreditoCRC > 0 Then
                                            ' The top-up is stored in Cap3 and also added to
                                            ' Total, so Total already includes it; a negative or
                                            ' zero shortfall adds nothing.
                                            CREDITO_INFONAVIT.Cap3 = CreditoCRC
                                            CREDITO_INFONAVIT.Total += CreditoCRC
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                Else
                    CREDITO_INFONAVIT.Total = 0
                End If
            End If

        Catch ex As Exception
            ' An error leaves concept 56 with whatever Total it had when the error occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '16/Nov/2011
    'El descuento del mes anterior que se efectuo(si se efectuo), se ajusta en este concepto
    'para que sea cargado mas sin embargo se resta para revertirlo

    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("56A").Cap1 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap1
            ElseIf CONCEPTOS("56A").Cap2 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap2
            ElseIf CONCEPTOS("56A").Cap3 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 56C with the same first-non-zero capture rule, leaving Total unchanged when
    ''' nothing is captured.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("56C").Cap1 <> 0 Then
                CONCEPTOS("56C").Total = CONCEPTOS("56C").Cap1
            ElseIf CONCEPTOS("56C").Cap2 <> 0 Then
                CONCEPTOS("56C").Total = CONCEPTOS("56C").Cap2
            ElseIf CONCEPTOS("56C").Cap3 <> 0 Then
                CONCEPTOS("56C").Total = CONCEPTOS("56C").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 58, the union fee: a captured Cap1 wins, or 0 if Cap1 is zero; otherwise
    ''' employees whose CategoriaFactor is "S" get the fixed amount from gPARAMS02.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MesPeriodo As CLS_PERIODO = mPERIODO

            If CONCEPTOS("58").Capturado Then

                If CONCEPTOS("58").Cap1 <> 0 Then
                    CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
                Else
                    CONCEPTOS("58").Total = 0
                End If
            Else
                ' For other categories nothing is assigned, so Total keeps any earlier value.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 58A, the union registration fee, charged only to category "S" employees who
    ''' have no perceptions accumulated in the year yet, so it applies in the first paid period of
    ''' the year.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("58A").Capturado Then

                If CONCEPTOS("58A").Cap1 <> 0 Then
                    CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1
                Else
                    CONCEPTOS("58A").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    CONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58B is reset to 0 and only a captured non-zero Cap1 gives it a value; it has no
    ''' formula.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MesPeriodo As CLS_PERIODO = mPERIODO

            CONCEPTOS("58B").Total = 0

            If CONCEPTOS("58B").Capturado Then
                If CONCEPTOS("58B").Cap1 <> 0 Then
                    CONCEPTOS("58B").Total = CONCEPTOS("58B").Cap1
                Else
                    CONCEPTOS("58B").Total = 0
                End If

            Else
            End If
        Catch EX As System.Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 59, the dining deduction, as a per-day meal amount times the employee's counted
    ''' days, unless the employee's extra data marks the service as not used.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim MesPeriodo As CLS_PERIODO = mPERIODO


            Dim Faltas As Double

            Dim dt() As System.Data.DataRow
            Dim ValeComedor As String 'Dato opcional
            Dim MOntoValeComedor As Double

            '25/Enero/2014
            'Se cambian los pesos por alimentos para que se calculen
            'dependiendo de la unidad de medida del SMG 
            Dim PesoDiasALimentos As Double
            MOntoValeComedor = gPARAMS02.SalarioMinimoDf
            ' PesoDiasALimentos is computed here but the amount charged below comes from
            ' gPARAMS02.Alimentos.
            PesoDiasALimentos = MOntoValeComedor * 2 * 1.2


            If CONCEPTOS("59").Capturado Then

                If CONCEPTOS("59").Cap1 <> 0 Then
                    CONCEPTOS("59").Total = CONCEPTOS("59").Cap1
                Else
                    CONCEPTOS("59").Total = 0
                End If
            Else

                ValeComedor = ""
                ' Only the first extra-data row for the employee is used, and a null uso_comedor
                ' is read as an empty string.
                dt = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "'")
                If dt.Length > 0 Then
                    ValeComedor = IIf(Not IsDBNull(dt(0)("uso_comedor")), dt(0)("uso_comedor"), "")
                End If

                'Si tiene marcado 1 sera si tiene descuento comedor
                'Si tiene marcado la letra N sera no tendra descuento comedor
                If gPARAMS02.DescuentoComedor And CONCEPTOS("PERC").Total > 0 And Mid(ValeComedor.Trim.ToUpper, 1, 1) <> "N" Then
                    Faltas = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("SEPD").Total
                    Faltas -= CONCEPTOS("DAUS").Total

                    ' The day count is floored at zero before the payroll-type adjustment, then
                    ' the adjusted value is checked again when the Total is set.
                    Faltas = IIf(Faltas < 0, 0, Faltas)
                    ' Payroll type 1 drops one day and type 2 drops two. Example: 7 days on type 1
                    ' leave 6 days times Alimentos; 1 day on type 2 leaves -1, which charges 0.
                    If MesPeriodo.TipoNomina = 1 Then Faltas -= 1
                    If MesPeriodo.TipoNomina = 2 Then Faltas -= 2

                    CONCEPTOS("59").Total = IIf(Faltas > 0, gPARAMS02.Alimentos * Faltas, 0) 'comida de lunes a sabado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 60A is reset to 0 and only a captured non-zero Cap1 gives it a value.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS("60A").Total = 0

            If CONCEPTOS("60A").Capturado Then
                If CONCEPTOS("60A").Cap1 <> 0 Then
                    CONCEPTOS("60A").Total = CONCEPTOS("60A").Cap1
                Else
                    CONCEPTOS("60A").Total = 0
                End If

            Else
            End If
        Catch EX As System.Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & EX.Message)
        End Try
    End Function


    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Cap1 is a number of days at the daily salary and Cap2 a fixed amount added on; e.g.
            ' 3 days at 200 plus 50 give 650.
            CONCEPTOS("61").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("61").Cap1 + CONCEPTOS("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 65 from the first non-zero of Cap1, Cap2, Cap3; with all three zero the
    ''' previous Total is kept.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("65").Cap1 <> 0 Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap1
            ElseIf CONCEPTOS("65").Cap2 <> 0 Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap2
            ElseIf CONCEPTOS("65").Cap3 <> 0 Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A gets Cap1 only when captured, 0 when captured with a zero Cap1, and is left
    ''' untouched when not captured.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("65A").Capturado Then

                If CONCEPTOS("65A").Cap1 <> 0 Then
                    CONCEPTOS("65A").Total = CONCEPTOS("65A").Cap1
                Else
                    CONCEPTOS("65A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Uses the same days-times-daily-salary-plus-amount rule as concept 61.
            CONCEPTOS("65B").Total = CONCEPTOS("65B").Cap1 * mTRABAJADOR.SueldoDiario + CONCEPTOS("65B").Cap2

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try

    End Function


    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Concept 65C is always its Cap1, including zero when nothing was entered.
            CONCEPTOS("65C").Total = CONCEPTOS("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    '28/OCT/2010
    'COBRO POR EXTRAVIO O NUEVA TARJETA

    Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Concept 65E is always its Cap1.
            CONCEPTOS("65E").Total = CONCEPTOS("65E").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 66, the housing insurance charge, which applies only when concept 56 already
    ''' has a non-zero Total for this period, so d_56_CreditoInfonavit must run first.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim MesPeriodo As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANTERIORES As CLS_COLLECTION_CONCEPTOS = mANUALES

            If CONCEPTOS("56").Total <> 0 Then

                If CONCEPTOS("66").Capturado Then

                    If CONCEPTOS("66").Cap1 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    ElseIf CONCEPTOS("66").Cap2 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                    ElseIf CONCEPTOS("66").Cap3 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                    Else
                        ' When captured with all three captures zero, this assigns Cap1, which is
                        ' 0.
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If
                Else
                    ' The policy amount is charged at most once per two-month block: once the
                    ' block's accumulated charge reaches the policy amount, Total is 0.
                    If ANTERIORES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If MesPeriodo.IsBimestreFin Then

                            ' At the end of the block only the remainder is charged. Example:
                            ' policy 15 with 5 already charged gives 10.
                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANTERIORES("66").AcumuladoBimestral

                        ElseIf MesPeriodo.IsBimestreInicio Then

                            ' At the start of the block the full policy amount is charged.
                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit

                        Else
                            'ESTO NUNCA DEBE OCURRIR
                            'SOLO SUCEDERIA SI SE QUEDO ALGUN BIMESTRE SIN LIQUDARSE EL
                            'SEGURO DE INFONAVIT Y SE REANUDARA EN EL ULTIMO PERIODO 
                            'DEL BIMESTRE

                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANTERIORES("66").AcumuladoBimestral

                        End If
                    Else
                        CONCEPTOS("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 is always its Cap1.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS("69").Total = CONCEPTOS("69").Cap1

        Catch EX As System.Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 is reset to 0 and then set to a fixed amount for category "S" employees.
    ''' </summary>
    Function d_73_SeguroCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '20 ENE 2011
            'AGREGAR ESTE CONCEPTO QUE APARECE DESCUENTO EN INSPECCIONO OTROS DESCUENTOS

            CONCEPTOS("73").Total = 0

            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                CONCEPTOS("73").Total = 33
            End If

        Catch EX As System.Exception
            MessageBox.Show("d_73_SeguroCroc_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 77 follows the same rule as concept 73, with its own fixed amount for category "S"
    ''' employees.
    ''' </summary>
    Function d_77_ServiCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '20 ENE 2011
            'AGREGAR ESTE CONCEPTO QUE APARECE DESCUENTO EN INSPECCIONO OTROS DESCUENTOS

            CONCEPTOS("77").Total = 0

            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                CONCEPTOS("77").Total = 2.5
            End If

        Catch EX As System.Exception
            MessageBox.Show("d_77_SeguroCroc_ : " & EX.Message)
        End Try
    End Function
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Concept 85 is always its Cap1.
            CONCEPTOS("85").Total = CONCEPTOS("85").Cap1
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Concept 86 is always its Cap1.
            CONCEPTOS("86").Total = CONCEPTOS("86").Cap1
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 99 from the amount that CLS_CONCEPTO.GetSobreGiro returns for the employee, the
    ''' period's current sequence and the period key.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim ua As Double
            Dim MesPeriodo As CLS_PERIODO = mPERIODO

            ' Cap1 is overwritten on every run, so any value entered by hand is replaced by the
            ' looked-up amount before it is copied into Total.
            CONCEPTOS("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRABAJADOR.Clave.Trim, MesPeriodo.SecuenciaActual, MesPeriodo.Clave)
            CONCEPTOS("99").Total = CONCEPTOS("99").Cap1


        Catch EX As System.Exception
            MessageBox.Show("d_99_SobreGiro_ : " & EX.Message)
        End Try
    End Function

End Class
