' Computes payroll deduction concepts for one worker by writing the Total of entries in the
' mCONCEPTOS collection, each method handling the concept key shown in its name. Most methods let
' a manual capture decide Total first, through the Capturado flag with Cap1 and in some methods
' Cap2 or Cap3. The few with computed rules fall back on worker fields, global parameters in
' gPARAMS02, and month or bimester accumulations read from mANUALES. Several formulas read Totals
' of other concepts (DVIG, DPEND, DAUS, DNOM, 40, 41 and 56), so the caller must run those first
' in the same pass. Each method catches every exception, shows it in a MessageBox and returns
' without rethrowing, so a failed formula leaves its Total as it stood at the failure and the run
' goes on.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports CONSOFT
Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

    ''' <summary>
    ''' The first non-zero capture wins, in the order Cap1, Cap2, Cap3. When all three are zero,
    ''' Total is not touched.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' The tests compare against zero rather than checking Capturado, so a value in
                ' Cap1 is used even when the concept is not flagged as captured. A negative
                ' capture also counts as non-zero and is copied into Total.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

        Catch ex As Exception
            ' The exception is only displayed, so the caller cannot tell that this concept failed
            ' and continues with whatever Total held at that moment.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total for concept 58 comes from one of three sources, tried in order: the captured Cap1, the
    ''' flat gPARAMS02.CuotaSindicalMonto, or 3% of the daily salary over the payable days.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim Bimestre As CLS_PERIODO = mPERIODO
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoZona

                ' A captured Cap1 overrides both computed rules. When no branch matches, Total is
                ' not reset and keeps any value it already had.
                If .Item("58").Capturado Then
                    ' Cap1 is taken even when it is zero, so a capture of 0 cancels the union fee
                    ' for this period.
                    .Item("58").Total = .Item("58").Cap1

                ElseIf (Trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (Trabajador.ClaveCompania.Trim <> "001" And
                        Trabajador.ClaveCompania.Trim <> "002" And
                        Trabajador.ClaveCompania.Trim <> "003" And
                        Trabajador.ClaveCompania.Trim <> "004" And
                        Trabajador.ClaveCompania.Trim <> "006" And
                        Trabajador.ClaveCompania.Trim <> "012")
                        ) Or (Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim <> "005") Then
                    ' The first group needs category S, a non-zero fee and a company outside 001,
                    ' 002, 003, 004, 006 and 012. The second group, joined by Or, needs only
                    ' company 005 with a branch other than 005, whatever the category or fee
                    ' amount. Example: company 005, branch 010, category C still gets the flat
                    ' amount, even when it is 0.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                ElseIf Trabajador.CategoriaFactor.Trim = "S" Then
                    ' Payable days are current plus pending days minus absences. Example: 15 + 0 -
                    ' 1 = 14 days at a daily salary of 300 gives 300 * 0.03 * 14 = 126.
                    Dim mDias As Double = (.Item("DVIG").Total + .Item("DPEND").Total) - .Item("DAUS").Total
                    ' Category S workers reach this rule when their company is in the excluded
                    ' list or when the flat fee is 0. If absences exceed current plus pending
                    ' days, mDias is negative and so is Total, since nothing clamps it.
                    .Item("58").Total = (Trabajador.SueldoDiario * 0.03) * (mDias)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Only category S workers of companies 009 and 012 are handled. For anyone else no branch
    ''' runs, and Total keeps the value it had before the call.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Bimestre As CLS_PERIODO = mPERIODO
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                ' Trim lets company keys stored with padding, such as "009 ", still match.
                If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then

                    If Trabajador.CategoriaFactor.Trim = "S" Then

                        If .Item("58A").Capturado Then
                            ' A captured Cap1 replaces the monthly schedule entirely, and mANU is
                            ' not consulted on this path.
                            .Item("58A").Total = .Item("58A").Cap1

                        Else
                            ' And does not short-circuit, so mANU.Item("58A") is looked up even
                            ' outside month end. At month end the charge tops the month up to 69.
                            ' Example: 34.50 already accumulated gives 34.50, and nothing
                            ' accumulated gives the full 69. A month that already reached 69
                            ' is charged 0.
                            If Bimestre.IsMesFin And mANU.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANU.Item("58A").AcumuladoMensual

                            ElseIf Bimestre.IsMesFin Then
                                .Item("58A").Total = 0

                            Else
                                ' Outside month end each period is charged half of the 69 monthly
                                ' amount, whatever has already accumulated.
                                .Item("58A").Total = 34.50

                            End If

                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same company and category filter as 58A, so workers outside 009 and 012 or outside
    ''' category S keep their existing Total.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Bimestre As CLS_PERIODO = mPERIODO
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then

                    If Trabajador.CategoriaFactor.Trim = "S" Then

                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1

                        Else
                            ' Same pattern as 58A, with a monthly target of 5 and 2.5 per period.
                            ' Example: 2.5 accumulated at month end gives 2.5.
                            If Bimestre.IsMesFin And mANU.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANU.Item("58B").AcumuladoMensual
                            ElseIf Bimestre.IsMesFin Then
                                .Item("58B").Total = 0
                            Else
                                .Item("58B").Total = 2.5
                            End If

                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 59 ends as a captured amount, as the category C sum of concepts 40 and 41, or as 0.
    ''' Workers who are neither captured nor category C stay at the 0 written first.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Bimestre As CLS_PERIODO = mPERIODO
                Dim mMonto As Double
                Dim mSalario As Double

                mSalario = gPARAMS02.SalarioMinimoDf

                mMonto = mSalario * 2 * 1.2

                ' Total is cleared first, so a captured concept with both Cap1 and Cap2 at zero
                ' ends at 0 rather than keeping an earlier value.
                .Item("59").Total = 0
                ' When Capturado is set, the category C rule is skipped even if both captures are
                ' zero, so such a worker is charged 0 rather than the 40 plus 41 sum.
                If .Item("59").Capturado Then

                    ' Cap1 takes priority over Cap2, so a worker captured with both an amount and
                    ' a quantity is charged only the amount.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a quantity priced at the gPARAMS02.Alimentos rate. Example: 10
                        ' with a rate of 25 gives 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0

                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                    ' Category "C" workers who have no capture are charged the sum of concepts 40
                    ' and 41, so those must already be totalled in this run.
                    .Item("59").Total = (.Item("40").Total + .Item("41").Total)

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is reset to 0 before the rules run, so every path that assigns nothing ends at 0. Only
    ''' a capture, or a category S worker of company 005 branch 005, yields a non-zero charge.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                .Item("60A").Total = 0

                If .Item("60A").Capturado Then
                    ' A capture replaces the rule even for workers outside company 005 or outside
                    ' category S.
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If Trabajador.CategoriaFactor.Trim = "S" Then
                        ' Only company 005, branch 005 gets the union life insurance here. This is
                        ' the branch that concept 58 leaves out of its flat union fee.
                        If (Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "005") Then
                            ' The amount comes straight from gPARAMS02 with no proration by days
                            ' worked or absences.
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                        
                    End If
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike most deductions here, the Capturado flag is not checked, so Cap1 and Cap2 are used
    ''' whether or not the concept is flagged as captured.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The inner With on mCONCEPTOS hides this outer block, which is why the salary is read
            ' through mTRABAJADOR by name.
            With mTRABAJADOR

                With mCONCEPTOS

                    ' Cap1 is read as a number of days at the daily salary and Cap2 as a fixed
                    ' amount. Example: salary 300, Cap1 2 and Cap2 100 give 700. Total is always
                    ' overwritten, so it becomes 0 when nothing is captured.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' As in the other capture-only deductions below, Total is written only when Capturado is set.
    ''' Otherwise it keeps whatever value it already had.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only Cap1 is used: Cap2 and Cap3 are ignored, and Cap1 is copied as it stands, including 0
    ''' or a negative value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS

                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("65A").Capturado Then
                    ' A captured Cap1 of 0 cancels the flat funeral charge for the period, even
                    ' for workers the rule would otherwise charge.
                    .Item("65A").Total = .Item("65A").Cap1

                Else
                    ' The flat funeral charge of 5 applies only to category "S" in company 001,
                    ' excluding type "SMA". Other workers without a capture keep their existing
                    ' Total.
                    If Trabajador.CategoriaFactor.Trim = "S" And Trabajador.ClaveCompania.Trim = "001" And Trabajador.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 depends on three inputs, read in this order: concept 56's Total from this run,
    ''' the capture on 66, and the bimester accumulation of 66 in mANU compared with
    ''' gPARAMS02.PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Bimestre As CLS_PERIODO = mPERIODO


            With mCONCEPTOS

                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Housing insurance is only charged when concept 56 already has a non-zero Total
                ' in this run, so 56 must be calculated before this one.
                If .Item("56").Total <> 0 Then

                    ' The capture is only examined once 56 is non-zero, so a captured amount is
                    ' dropped whenever 56 is zero.
                    If .Item("66").Capturado Then

                        ' The first non-zero capture wins, in the order Cap1, Cap2, Cap3. If all
                        ' three are zero, the final branch writes Cap1, which is 0.
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If

                    Else

                        ' Outside bimester end, the policy is split evenly over the periods of the
                        ' bimester. At bimester end only the remainder is charged, which absorbs
                        ' rounding. Example: a policy of 30 over 4 periods gives 7.5 each, and
                        ' with 22.5 accumulated the last period charges 7.5. Once the accumulated
                        ' amount reaches the policy, the charge is 0.
                        If mANU.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If Bimestre.IsBimestreFin Then
                                ' In this branch the accumulation is below the policy, so the
                                ' remainder charged at bimester end is always positive.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANU.Item("66").AcumuladoBimestral
                            Else
                                ' The per-period share does not look at the accumulation, so a
                                ' non-final period charges the full share even when less remains.
                                ' Example: policy 30 over 4 periods with 25 accumulated still
                                ' charges 7.5.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / Bimestre.PeriodosBimestre
                            End If

                        Else
                            .Item("66").Total = 0

                        End If
                    End If

                Else

                    ' Without concept 56 in this period the housing insurance is cleared, which
                    ' also discards any value Total held before the call.
                    .Item("66").Total = 0

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                'DESCUENTO ESPECIAL SI SE PRESENTA
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each capture-only deduction follows the pattern of 63, keyed by the literal in its method
    ''' name. A new one needs its key in the Capturado test, the Total target and the Cap1 source,
    ''' plus its own message prefix.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 77 comes from a capture or, for worker types starting with SM, from the company
    ''' rules below. DNOM must already be totalled in this run, because the percentage rule
    ''' multiplies by it.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1

                Else
                    ' The "SM" prefix also matches "SMA", the type that concept 65A excludes from
                    ' the funeral charge.
                    If Mid(Trabajador.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        ' The two company checks are separate If blocks. A trimmed key cannot
                        ' equal both 001 or 002 and 004, so at most one of them assigns Total.
                        If Trabajador.ClaveCompania.Trim = "001" Or Trabajador.ClaveCompania.Trim = "002" Then
                            ' Example: a daily salary of 400 at 5% over 15 days in DNOM gives 300.
                            .Item("77").Total = (Trabajador.SueldoDiario * 0.05) * .Item("DNOM").Total
                        End If
                        ' Company 004 pays a flat 284 per period. For any other company, Total is
                        ' left unchanged.
                        If Trabajador.ClaveCompania.Trim = "004" Then
                            .Item("77").Total = 284
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only like the deductions above: with Capturado unset, the function changes nothing
    ''' and returns.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function



End Class
