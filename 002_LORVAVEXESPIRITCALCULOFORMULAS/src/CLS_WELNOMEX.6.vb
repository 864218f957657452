' Computes one worker's payroll deduction, adjustment and day-count concepts for a period, writing
' each result into the Total of a keyed entry in the concept collection passed in. Most methods
' copy the first nonzero captured amount into Total, some only when the concept is flagged
' Capturado, and others derive Total from the daily salary, from other concepts' totals, or from
' absence rows. AJUS, REDO and 49 read totals that earlier formulas must already have set, such as
' TOTA, CHEQ, DVIG, DVAC, DPEND and the configured social-welfare concepts. They then add into the
' accumulating concepts DEDU, EXEN and PGR1, so each should run once per calculation and after its
' inputs. Every method catches its exceptions and shows the message in a message box instead of
' propagating, and none sets a return value.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO
#Region "VARIABLES Y PROPIEDADES"

#End Region


    ''' <summary>
    ''' Acts only when the concept was captured: a nonzero Cap1 becomes the total and a zero Cap1
    ''' clears it to 0. An uncaptured concept keeps whatever Total it already held.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) ' cuenta por cobrar a empleados
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero capture in the order Cap1, Cap2, Cap3; for example Cap1=0, Cap2=150,
    ''' Cap3=80 gives Total 150. If all three are zero, Total keeps its previous value, and the
    ''' Capturado flag is not consulted.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'gafetes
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
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        Finally
        End Try
    End Function


    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'dias pagados extraordinarios Oficinas
        Try
            With mCONCEPTOS
                ' Cap1 is a number of days paid at the worker's daily salary, and Cap2 is a direct
                ' amount added on top. For example, 2 days at 300 plus 50 gives 650. With no
                ' captures the result is 0, because nothing checks Capturado.
                .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65C").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero choice as d_65B_GAFETES_, applied to key 65D; all-zero captures leave
    ''' Total unchanged.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'clases de ingles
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
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero choice over Cap1..Cap3 for key 65E; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'otras deducciones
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
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero choice over Cap1..Cap3 for key 65F; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'tarjeta de salud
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
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero choice over Cap1..Cap3 for key 65G; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'UNIFORMES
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
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero choice over Cap1..Cap3 for key 65H; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' BONO POBLADO APOYO 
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
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as d_65A_CxC_EMPLEADOS_, for key 65I: a nonzero Cap1 becomes the
    ''' total, a zero Cap1 gives 0, and an uncaptured concept is left alone.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) ' HERRAMIENTAS DEL TRABAJADOR
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as d_65A_CxC_EMPLEADOS_, for key 65J.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) ' TURIBONOS DEL TRABAJADOR
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Charges concept 66 only when concept 56 already has a nonzero total, so 56 must be
    ''' calculated first; otherwise 66 is forced to 0. A captured 66 takes the first nonzero of
    ''' Cap1..Cap3. An uncaptured 66 gets the fixed amount 13.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'SEGURO DE VIVIENDA
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            With mTRABAJADOR
                If CONCEPTOS.Item("56").Total <> 0 Then
                    If CONCEPTOS.Item("66").Capturado Then
                        If CONCEPTOS.Item("66").Cap1 <> 0 Then
                            CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                        ElseIf CONCEPTOS.Item("66").Cap2 <> 0 Then
                            CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap2
                        ElseIf CONCEPTOS.Item("66").Cap3 <> 0 Then
                            CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap3
                        Else
                            ' Cap1 is zero on this branch, so a captured concept with no amounts
                            ' ends at 0 rather than keeping an older Total.
                            CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                        End If
                    Else
                        CONCEPTOS.Item("66").Total = 13
                    End If
                Else
                    CONCEPTOS.Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1..Cap3 becomes the total for key 66A; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  'CURSO DE INGLES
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
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1..Cap3 becomes the total for key 66B; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  'CURSO DE FRANCES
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
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' First nonzero of Cap1..Cap3 becomes the total for key 66C; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'descuento de calzado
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
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1..Cap3 becomes the total for key 67, regardless of Capturado; all-zero
    ''' captures leave Total unchanged.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION) 'AJUSTE SUELDO NETO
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

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1..Cap3 becomes the total for key 68; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descuento por ventas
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
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1..Cap3 becomes the total for key 69; all-zero captures leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'OTROS DESCUENTOS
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
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' For a captured concept 79, Cap1 is a number of hours valued at one eighth of the daily
    ''' salary each. Cap2 is a direct amount used only when Cap1 is zero, and with both zero the
    ''' total is 0. An uncaptured concept is left as it was.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'HORAS NO LABORADAS
        Dim HNL As CLS_CONCEPTO
        Try

            HNL = mCONCEPTOS.Item("79")
            If HNL.Capturado Then
                If HNL.Cap1 <> 0 Then
                    ' Example: a daily salary of 400 and 3 hours give 400 / 8 * 3 = 150.
                    HNL.Total = mTRABAJADOR.SueldoDiario / 8 * HNL.Cap1
                ElseIf HNL.Cap2 <> 0 Then
                    HNL.Total = HNL.Cap2
                Else
                    HNL.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Splits net pay into a whole part and a fractional remainder. Net pay is TOTA for cash
    ''' payment and CHEQ otherwise, plus the adjustment carried on the worker from before. The whole
    ''' part replaces net pay, the remainder goes to AJUS, and AJUS is added to DEDU. Net pay must
    ''' therefore be final before this runs.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'AJUSTES
        'FORMULARIO AGREGADO 10/FEBRERO/2006
        Dim TOTAL As Integer
        Try
            With mCONCEPTOS
                ' The payment type is trimmed and upper-cased before comparing, so " efectivo "
                ' also selects the cash branch. Any other value, including an empty one, uses
                ' CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero. For example, TOTA 1234.67 with a carried
                    ' 0.25 gives 1234.92, whole part 1234 and AJUS 0.92; a negative -5.4 gives -5
                    ' and AJUS -0.4. Sums beyond the Int32 range make Convert.ToInt32 throw, which
                    ' lands in the message box.
                    TOTAL = Convert.ToInt32(Decimal.Truncate(New Decimal((.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - CDbl(TOTAL)
                    .Item("TOTA").Total = TOTAL
                    ' DEDU is accumulated with +=, so running this method more than once in the
                    ' same calculation adds a remainder again.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same split as the cash branch, but applied to the CHEQ total.
                    TOTAL = Convert.ToInt32(Decimal.Truncate(New Decimal((.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - CDbl(TOTAL)
                    .Item("CHEQ").Total = TOTAL
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay (TOTA for cash, CHEQ otherwise) to a whole amount. The difference, rounded to
    ''' two decimals, goes to REDO and is added to DEDU. Unlike d_AJUS_AJUSTES_, the result is held
    ''' in a Double, and no carried adjustment is included.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FORMULARIO AGREGADO 10/FEBRERO/2006
        Dim dblREDONDEO As Double
        Dim TOTAL As Double
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits rounds midpoints to the nearest even number, so
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236. Example: 1234.67 rounds to
                    ' 1235, giving REDO -0.33, which lowers DEDU by 0.33.
                    TOTAL = System.Math.Round(.Item("TOTA").Total, 0)
                    dblREDONDEO = .Item("TOTA").Total - TOTAL
                    ' Rounding the difference to cents removes binary floating-point residue, so
                    ' REDO is stored as an exact two-decimal figure.
                    dblREDONDEO = System.Math.Round(dblREDONDEO, 2)
                    .Item("REDO").Total = dblREDONDEO
                    .Item("TOTA").Total = TOTAL
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    TOTAL = System.Math.Round(.Item("CHEQ").Total, 0)
                    dblREDONDEO = .Item("CHEQ").Total - TOTAL
                    dblREDONDEO = System.Math.Round(dblREDONDEO, 2)
                    .Item("REDO").Total = dblREDONDEO
                    .Item("CHEQ").Total = TOTAL
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the configured social-welfare concepts into concept 49. It then splits that sum into an
    ''' exempt part, capped at the daily minimum-salary figure times the counted days, and a taxed
    ''' remainder. The exempt part is posted to EX49 and EXEN and the taxed part to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ITEM As Object
        Dim DIAS_IMSS As Integer
        Dim UMA As Double
        Dim EXENTO_GRAVADO As Double
        Dim SM As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                ' The day count comes from the DVIG, DVAC and DPEND totals, so those concepts,
                ' including c_DIAS_DiasVacaciones for DVAC, must be computed before this.
                DIAS_IMSS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                UMA = SM * DIAS_IMSS
                ' The cap is truncated to a whole amount; for example, a salary of 200.5 times 15
                ' days is 3007.5, which becomes 3007.
                UMA = System.Convert.ToDouble(Decimal.Truncate(New Decimal(UMA)))

                ' Each listed key's Total is added onto whatever concept 49 already holds, so 49
                ' is expected to start at zero; running this twice double-counts.
                For Each ITEM In gPARAMS02.ConceptosPrevisionSocial
                    CONCEPTOS.Item("49").Total += CONCEPTOS.Item(ITEM).Total
                Next
                ' Exempt is the smaller of the sum and the cap. For example, a cap of 3000 and a
                ' sum of 3500 give 3000 exempt and 500 taxed, while a sum of 2500 is fully exempt.
                EXENTO_GRAVADO = IIf(CONCEPTOS.Item("49").Total <= UMA, CONCEPTOS.Item("49").Total, UMA)
                CONCEPTOS.Item("EX49").Total = EXENTO_GRAVADO
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("49").Total - CONCEPTOS.Item("EX49").Total

                ' The same split is stored on concept 49 itself, so its Exento and Gravado fields
                ' match the amounts posted to EX49 and PGR1.
                CONCEPTOS.Item("49").Exento = EXENTO_GRAVADO
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Fills the vacation-day concept DVAC. A captured, nonzero Cap1 wins. An uncaptured concept
    ''' takes the worker's DiasVacaciones when that is positive. In any other case DVAC keeps its
    ''' earlier Total, which c_49_PREVISION_SOCIAL_ later reads as part of its day count.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dblD380 As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                If CONCEPTOS.Item("DVAC").Capturado Then
                    If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                        CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                    End If
                Else
                    dblD380 = mTRABAJADOR.DiasVacaciones
                    If dblD380 > 0 Then
                        CONCEPTOS.Item("DVAC").Total = dblD380
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days as the number of absence rows of type PP for this worker within
    ''' the date window, unless the concept was captured, in which case Cap1 is used directly. The
    ''' method is Overridable, so a derived formula class can replace this counting.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dtrAUSENTISMOS As DataRow()
        Dim FechaMenor As DateTime
        Dim FechaMayor As DateTime
        Dim strCriterio As String
        Dim intCNTd As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            intCNTd = 0
            With CONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' Parameter value "A" selects the period's cut-off dates as the window; any
                    ' other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaMenor = mPERIODO.FechaCorteInicial
                        FechaMayor = mPERIODO.FechaCorteFinal
                    Else
                        FechaMenor = mPERIODO.FechaInicial
                        FechaMayor = mPERIODO.FechaFinal
                    End If
                    ' If the worker's last movement falls inside the window, counting starts from
                    ' that date. For example, a window from the 1st to the 15th with a movement on
                    ' the 10th counts only rows dated the 10th to the 15th.
                    If mTRABAJADOR.FechaUltimoMov >= FechaMenor And mTRABAJADOR.FechaUltimoMov <= FechaMayor Then
                        FechaMenor = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Single quotes in the worker key are doubled so the key stays one literal
                    ' inside the DataTable filter expression. Both bounds are inclusive and
                    ' written in dd/MM/yyyy form.
                    strCriterio = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                & "(fha194>='" & Format(FechaMenor, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaMayor, "dd/MM/yyyy") & "') and " _
                                & "(tipo ='PP')"
                    dtrAUSENTISMOS = gdtAUSENTISMOSc.Select(strCriterio)
                    ' Each matching row counts as one day, so the day count equals the number of
                    ' rows returned by the filter.
                    intCNTd = dtrAUSENTISMOS.Length

                    ' The count is written to Cap1 as well as Total. Capturado is not set here, so
                    ' a later run recounts from the absence table instead of taking the captured
                    ' branch.
                    .Item("DPXP").Cap1 = intCNTd
                    .Item("DPXP").Total = intCNTd
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        Finally
        End Try

    End Function


End Class
