' Works out the payroll concept totals for one worker in one period. Every method reads and writes
' entries of the shared concepts collection, keyed by concept code. Most deductions copy a
' captured amount into Total. Some values are derived instead: 65 from a daily base, 49 by capping
' social-welfare income, DVIG and DPXP as day counts, and REDO by rounding net pay. Call order
' matters, because each method reads totals that other methods must already have set: DVIG needs
' DVAC and DPXP, 49 needs the day concepts, and REDO needs the finished TOTA or CHEQ. Each method
' catches its own errors and shows them in a message box, so the run goes on with whatever totals
' were already written.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Convert
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MinetraLogic

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

#Region "Conceptos Calculados"

    ''' <summary>
    ''' When 65 is captured, its total is Cap1, or zero if Cap1 is zero. Otherwise it is derived as
    ''' 20% of the daily base times the period days. With a base of 100 and 15 days that gives 100 *
    ''' 0.2 * 15 = 300. A worker with a blank Referencia keeps whatever Total the concept already
    ''' had.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65 HABITACION 1
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0.0
                    End If
                Else

                    ' The UMA daily value is used only when AplicaUma is exactly "SI", and the
                    ' test is case-sensitive. Any other value selects the daily minimum wage. IIf
                    ' evaluates both parameters before choosing one.
                    Dim xSMDF As Double = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = xSMDF * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As System.Exception
            ' Only the message is shown; the exception is swallowed, and Total keeps any value it
            ' had before the failure.
            System.Windows.Forms.MessageBox.Show("d_65_HABITACION_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This method acts only when 65A is captured, and then the total is Cap1 or zero. An
    ''' uncaptured concept keeps its previous Total untouched.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '65A
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0.0
                    End If
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total becomes the first nonzero value among Cap1, Cap2 and Cap3, and the Capturado flag is
    ''' never checked. For example, Cap1 = 0, Cap2 = 50 and Cap3 = 80 gives 50. If all three are
    ''' zero, Total is left as it was.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65B
        Try
            With mCONCEPTOS

                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65B_GAFETES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike its siblings, Cap1 here is multiplied by the daily salary, while Cap2 and Cap3 are
    ''' taken as amounts. For example, Cap1 = 2 with SueldoDiario 350 gives 700. Cap2 is used only
    ''' when Cap1 is zero.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65C
        Try
            With mCONCEPTOS

                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero rule over Cap1, Cap2 and Cap3. Negative captures count as
    ''' nonzero, so Cap1 = -20 gives a total of -20.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65D
        Try
            With mCONCEPTOS

                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65D_LIBROS_INGLES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero capture wins, so a value in Cap1 hides any value in Cap2 or Cap3. All-zero
    ''' captures leave Total unchanged.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65E
        Try
            With mCONCEPTOS

                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection over the three capture fields, with no Capturado
    ''' check.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65F
        Try
            With mCONCEPTOS

                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65F_TARJETA_SALUD_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection. Cap2 is only considered when Cap1 is exactly
    ''' zero.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65G
        Try
            With mCONCEPTOS

                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65G_UNIFORMES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection over Cap1, Cap2 and Cap3, and leaves Total
    ''' unchanged when all are zero.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '65H
        Try
            With mCONCEPTOS

                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65H_POBLADO_APOYO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This acts only when 65I is captured, setting Total to Cap1 or zero. An uncaptured concept
    ''' keeps its prior Total.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '65I 
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0.0
                    End If
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This acts only when 65J is captured, and then Total is Cap1 or zero. Otherwise Total is not
    ''' touched.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '65J 
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0.0
                    End If
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65J_CxC_TURIBONOS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 66 follows the capture-only rule: captured gives Cap1 or zero, and uncaptured leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '66
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0.0
                    End If
                End If
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection over the three capture fields.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '66A
        Try
            With mCONCEPTOS

                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66A_CURSO_INGLES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection. For example, Cap1 = 0, Cap2 = 0 and Cap3 = 120
    ''' gives 120.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '66B
        Try
            With mCONCEPTOS

                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66B_CURSO_FRANCES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection over Cap1, Cap2 and Cap3, with no Capturado
    ''' check.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '66C
        Try
            With mCONCEPTOS

                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66C_DESC_CALZADO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero capture becomes the adjustment, and it may be negative. All-zero captures
    ''' keep the earlier Total.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '67
        Try

            With mCONCEPTOS

                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection over the three capture fields.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '68 
        Try
            With mCONCEPTOS

                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_68_DESC_VENTAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the same first-nonzero selection. Total is untouched when all captures are zero.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '69
        Try
            With mCONCEPTOS

                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds net pay to whole units and records the difference in REDO. TOTA is rounded for cash
    ''' payment and CHEQ for any other payment type. This must run after TOTA, CHEQ and DEDU are
    ''' final.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim R_Entera, R_REDO As Double

                ' The comparison trims and upper-cases the payment type, so "efectivo " also takes
                ' the cash branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a midpoint mode rounds halves to even, so 1234.5 becomes
                    ' 1234 and 1235.5 becomes 1236.
                    R_Entera = Math.Round(.Item("TOTA").Total, 0)
                    R_REDO = .Item("TOTA").Total - R_Entera
                    ' Rounding the difference to two decimals drops floating residue. For example,
                    ' 1234.56 - 1235 gives -0.44 rather than -0.4399999.
                    R_REDO = Math.Round(R_REDO, 2)

                    .Item("REDO").Total = R_REDO
                    .Item("TOTA").Total = R_Entera

                    ' TOTA drops by REDO while DEDU rises by the same amount, so TOTA + DEDU is
                    ' unchanged. With TOTA 1234.40, REDO is 0.40, TOTA becomes 1234 and DEDU rises
                    ' by 0.40.
                    .Item("DEDU").Total += .Item("REDO").Total

                Else
                    R_Entera = Math.Round(.Item("CHEQ").Total, 0)
                    R_REDO = .Item("CHEQ").Total - R_Entera
                    R_REDO = Math.Round(R_REDO, 2)

                    .Item("REDO").Total = R_REDO
                    ' The non-cash branch works the same way on CHEQ. For example, 980.75 becomes
                    ' 981, REDO is -0.25 and DEDU falls by 0.25.
                    .Item("CHEQ").Total = R_Entera

                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try

    End Function


#End Region

#Region "COVIDs"

    ''' <summary>
    ''' When DAGU is captured, Cap1 becomes the total even if it is zero. An uncaptured concept
    ''' keeps its previous Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE AGUINALDO A PAGAR
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When DPTU is captured, Total is Cap1 with no zero check. Otherwise Total stays as it was.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE PTU
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the configured social-welfare concepts into 49 and splits the sum into an exempt part
    ''' and a taxed part. The exempt part is capped at the daily base times the paid days. The
    ''' exempt part is added to EXEN, and the excess goes to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '49 PREVISION SOCIAL
        Try

            With mCONCEPTOS
                Dim vCONCEPTOS_PREV_SOC As Double
                Dim xTOPE_PREVISION As Double
                Dim xCONCEPTO As Object
                Dim xSMDF, xDIAS_PREVISION As Double

                ' The day concepts DVIG, DVAC, DPEND and DPXP must already hold their totals. CInt
                ' rounds halves to even, so 14.5 days counts as 14 and 15.5 as 16.
                xDIAS_PREVISION = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DPXP").Total)
                xSMDF = IIf(mCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                xTOPE_PREVISION = xSMDF * xDIAS_PREVISION
                ' The ceiling is truncated, not rounded. For example, 100.6 * 15 = 1509 stays
                ' 1509, while 1509.9 would become 1509.
                xTOPE_PREVISION = ToDouble(Decimal.Truncate(xTOPE_PREVISION))

                ' Each listed concept's Total is added onto 49's existing Total. Those concepts
                ' must therefore be computed first, and any amount already in 49 is included in
                ' the sum.
                For Each xCONCEPTO In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(xCONCEPTO).Total
                Next

                ' A sum exactly equal to the ceiling is fully exempt. For example, with a ceiling
                ' of 1500, a sum of 1800 gives 1500 exempt and 300 taxed, while a sum of 1200
                ' gives 1200 exempt and 0 taxed.
                vCONCEPTOS_PREV_SOC = IIf(.Item("49").Total <= xTOPE_PREVISION, .Item("49").Total, xTOPE_PREVISION)
                .Item("EX49").Total = vCONCEPTOS_PREV_SOC
                ' EXEN and PGR1 are accumulators, so a second call in the same calculation would
                ' add this concept's amounts again.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                ' Exento and Gravado repeat the same split on the concept itself, so Gravado
                ' equals the amount added to PGR1.
                .Item("49").Exento = vCONCEPTOS_PREV_SOC
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured DVAC takes Cap1 only when Cap1 is nonzero. An uncaptured DVAC takes the worker's
    ''' vacation days when they are positive. Any other case keeps the prior Total.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE VACACIONES 

        Try
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    Dim X_DIAS As Integer = mTRABAJADOR.DiasVacaciones
                    If X_DIAS > 0 Then
                        .Item("DVAC").Total = X_DIAS
                    End If
                End If

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts paternity-leave days as the number of matching absence rows. A captured DPXP simply
    ''' takes Cap1.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------------------
        'DPXP   DIAS DE PERMISO POR PATERNIDAD
        '------------------------------------------------------------------------------
        Try
            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim vDIAS As Integer = 0

                If mCONCEPTOS_.Item("DPXP").Capturado Then
                    mCONCEPTOS_.Item("DPXP").Total = mCONCEPTOS_.Item("DPXP").Cap1
                Else
                    Dim vQUERY As String
                    Dim vROWS As DataRow()
                    Dim vDESDE As Date
                    Dim vHASTA As Date

                    ' Setting "A" selects the period's cutoff dates as the window, and any other
                    ' setting selects the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vDESDE = mPERIODO_.FechaCorteInicial
                        vHASTA = mPERIODO_.FechaCorteFinal
                    Else
                        vDESDE = mPERIODO_.FechaInicial
                        vHASTA = mPERIODO_.FechaFinal
                    End If

                    ' A last movement date inside the window moves the window's start forward. For
                    ' example, a window from 01/03 to 15/03 with a last movement on 10/03 only
                    ' counts rows from 10/03 onwards.
                    If .FechaUltimoMov >= vDESDE And .FechaUltimoMov <= vHASTA Then
                        vDESDE = .FechaUltimoMov
                    End If

                    ' Apostrophes in the worker key are doubled so that the DataTable filter
                    ' literal stays well formed. The dates are written as day/month/year strings,
                    ' and only rows of type 'PP' are selected.
                    vQUERY = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " & _
                             "(fha194>='" & VB.Format(vDESDE, "dd/MM/yyyy") & "' and fha194<='" & VB.Format(vHASTA, "dd/MM/yyyy") & "') and " & _
                             "(tipo ='PP')"

                    vROWS = gdtAUSENTISMOSc.Select(vQUERY)

                    ' Each matching row counts as one day, so two rows with the same date count as
                    ' two days.
                    vDIAS = vROWS.Length
                    ' The count is also stored in Cap1, so the derived value appears as a capture
                    ' value even though the concept is not marked captured.
                    mCONCEPTOS_.Item("DPXP").Cap1 = vDIAS
                    mCONCEPTOS_.Item("DPXP").Total = vDIAS
                End If
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the days to pay, excluding vacation and paternity days, so DVAC and DPXP must be
    ''' calculated first. The result is clamped so it never goes below zero.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DVIG DIAS TRABAJADOR : RESTA DE LOS DIAS DE ALTA MENOS VACACIONES 
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = Nothing
        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim vDIAS As Integer = 0

        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            ' A captured DVIG with Cap1 of zero keeps the previous Total, and the clamp below
            ' still applies to it.
            If mCONCEPTOS_.Item("DVIG").Capturado Then
                If mCONCEPTOS_.Item("DVIG").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("DVIG").Total = mCONCEPTOS_.Item("DVIG").Cap1
                End If
            Else
                ' When concept 50 is captured, a full 15-day fortnight is assumed. For example,
                ' DVAC 5 and DPXP 2 give 15 - 7 = 8 days.
                If mCONCEPTOS_.Item("50").Capturado Then     'Se paga quincena completa
                    mCONCEPTOS_.Item("DVIG").Total = 15.0 - (mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("DPXP").Total)
                Else
                    ' Otherwise the worker's days worked are the base. For example, DiasTrabajados
                    ' 4 with DVAC 5 gives -1, which the clamp turns into 0.
                    mCONCEPTOS_.Item("DVIG").Total = mTRABAJADOR_.DiasTrabajados - (mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("DPXP").Total)
                End If
            End If

            ' The clamp also covers captured values, so a captured -3 ends as 0.
            If mCONCEPTOS_.Item("DVIG").Total < 0 Then
                mCONCEPTOS_.Item("DVIG").Total = 0
            End If
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR_.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

#End Region


End Class
