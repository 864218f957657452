' Payroll formula methods for one worker, each reading the captured inputs (Cap1, Cap2, Cap3,
' Capturado) of a concept in the keyed concept collection and writing that concept's Total back
' into the same collection; some also adjust other concepts such as DEDU, DVIG, EXEN, PGR1, TOTA
' or CHEQ. The collection is the shared state, so call order matters: DVIG subtracts the DVAC and
' DPXP totals, DAUS and DINCAP then subtract from DVIG, and c_49 reads DVIG, DVAC and DPEND. AJUS
' and REDO rewrite an already computed TOTA or CHEQ net and push the removed fraction into DEDU.
' Results live in the collection rather than in the return value, and each method catches its own
' exceptions and shows them in a message box so the run continues.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.I_FORMULARIO
Imports LORVAVEX.ESPIRIT.CALCULO.KARDEXMODULE
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_ENUMS

Partial Public Class CLS_SOLVER
    
#Region " IMPUESTOS INFONAVIT "


    ''' <summary> Metodo para calculo de la formula 65E_OTRAS_DEDUCCIONES_  </summary>
    ''' <remarks></remarks>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2, Cap3 becomes Total, in that priority; e.g. Cap1
                ' = 0, Cap2 = 150, Cap3 = 200 gives Total 150, and if all three are zero Total
                ' keeps whatever it held before.
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With

        Catch ex As Exception
            ' Any exception is only shown to the user; the concept's Total stays as it was and the
            ' caller proceeds with the next formula.
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary> Metodo para calculo de la formula 65F_TARJETA_SALUD_  </summary>
    ''' <remarks></remarks>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same Cap1, then Cap2, then Cap3 priority as 65E; all zero leaves Total
                ' unchanged.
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
        End Try

    End Function


    ''' <summary> Metodo para calculo de la formula 65G_UNIFORMES_  </summary>
    ''' <remarks></remarks>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule; a value in Cap3 is used only when Cap1 and Cap2
                ' are both zero.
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
        End Try

    End Function


    ''' <summary> Metodo para calculo de la formula 65H_POBLADO_APOYO_  </summary>
    ''' <remarks></remarks>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule applied to concept 65H.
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
        End Try

    End Function


    ''' <summary> Metodo para calculo de la formula 65I_CxC_HERRAMIENTAS_TRAB_  </summary>
    ''' <remarks></remarks>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Acts only when the concept is flagged as captured; otherwise Total is untouched.
                ' When captured, only Cap1 counts: a zero Cap1 forces Total to 0, clearing any
                ' earlier value, and Cap2 and Cap3 are ignored.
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
        End Try
    End Function



    ''' <summary> Metodo para calculo de la formula 65J_CxC_TURIBONOS_  </summary>
    ''' <remarks></remarks>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Same captured-only rule as 65I: Cap1 becomes Total, a zero Cap1 resets Total to
                ' 0, and an uncaptured concept is left alone.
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
        End Try
    End Function
#End Region

#Region "BONOS ADICIONALES"

    ''' <summary> Metodo para calculo de la formula 66A_CURSO_INGLES_  </summary>
    ''' <remarks></remarks>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule; e.g. Cap1 = 0, Cap2 = 0, Cap3 = 80 gives Total
                ' 80.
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
        End Try

    End Function

    ''' <summary> Metodo para calculo de la formula 66B_CURSO_FRANCES_  </summary>
    ''' <remarks></remarks>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule applied to concept 66B.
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
        End Try
    End Function

#End Region

#Region "AJUSTES "


    ''' <summary> Metodo para calculo de la formula 66C_DESC_CALZADO_ </summary>
    ''' <remarks></remarks>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule applied to concept 66C.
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
        End Try
    End Function

    ''' <summary> Metodo para calculo de la formula 67_AJUSTE_SUELDO_NETO_  </summary>
    ''' <remarks></remarks>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule applied to concept 67; it reads only the concept
                ' collection.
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
        End Try

    End Function
#End Region

#Region "OTROS DESCUENTOS"

    ''' <summary> Metodo para calculo de la formula 68_DESC_VENTAS_  </summary>
    ''' <remarks></remarks>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule applied to concept 68.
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
        End Try

    End Function

    ''' <summary> Metodo para calculo de la formula 69_OTROS_DESCUENTOS_  </summary>
    ''' <remarks></remarks>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same first-nonzero-capture rule applied to concept 69.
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
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 79 from captured hours or a captured amount; an uncaptured concept keeps
    ''' its current Total.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("79")
            If mCONCEPTO.Capturado Then
                ' Cap1 is read as hours, priced at the daily salary over an 8-hour day:
                ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150. Cap2 is taken as a ready
                ' amount, and with neither the Total is reset to 0.
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mTRABAJADOR.SueldoDiario / 8 * mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves the fractional part of the net pay, plus the worker's previous adjustment, out of the
    ''' net and into AJUS and the DEDU total. Cash workers (TipoPago "EFECTIVO", compared trimmed
    ''' and uppercased) use TOTA; everyone else uses CHEQ.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim TOTAL As Integer
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero: TOTA 1234.56 plus AJUSTE_anterior 0.30 is
                    ' 1234.86, giving TOTAL 1234; a negative net such as -10.4 gives -10. Values
                    ' outside the Int32 range make Convert.ToInt32 throw, which the Catch reports.
                    TOTAL = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' AJUS must be computed from the old TOTA before the next line overwrites it;
                    ' in the example AJUS = 1234.86 - 1234 = 0.86.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - TOTAL
                    .Item("TOTA").Total = TOTAL
                    ' The removed fraction is added to DEDU, so the deduction total rises by the
                    ' same 0.86 that left the net.
                    CType(mCONCEPTOS("DEDU"), CLS_CONCEPTO).Total += .Item("AJUS").Total
                Else
                    ' Same split applied to the CHEQ net when the pay type is anything other than
                    ' cash.
                    TOTAL = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - TOTAL
                    .Item("CHEQ").Total = TOTAL
                    CType(mCONCEPTOS("DEDU"), CLS_CONCEPTO).Total += .Item("AJUS").Total
                End If
               
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net (TOTA for cash, CHEQ otherwise) to whole units and records the difference in
    ''' REDO and the DEDU total.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim TOTAL, REDONDEO As Double
                    ' Math.Round with no mode uses banker's rounding, so exact halves go to the
                    ' even unit: 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    TOTAL = Math.Round(.Item("TOTA").Total, 0)
                    ' Difference is original minus rounded; 1234.56 rounds to 1235, so REDONDEO =
                    ' -0.44. The extra two-decimal rounding removes floating residue from the
                    ' Double subtraction.
                    REDONDEO = .Item("TOTA").Total - TOTAL
                    REDONDEO = Math.Round(REDONDEO, 2)
                    .Item("REDO").Total = REDONDEO
                    .Item("TOTA").Total = TOTAL
                    ' DEDU receives the signed difference, so rounding up lowers it (here by 0.44)
                    ' and rounding down raises it.
                    CType(mCONCEPTOS("DEDU"), CLS_CONCEPTO).Total += .Item("REDO").Total
                Else
                    Dim TOTAL, REDONDEO As Double
                    ' Same rounding applied to the CHEQ net; REDO is read from CHEQ before CHEQ is
                    ' replaced.
                    TOTAL = Math.Round(.Item("CHEQ").Total, 0)
                    REDONDEO = .Item("CHEQ").Total - TOTAL
                    REDONDEO = Math.Round(REDONDEO, 2)
                    .Item("REDO").Total = REDONDEO
                    .Item("CHEQ").Total = TOTAL
                    CType(mCONCEPTOS("DEDU"), CLS_CONCEPTO).Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Constancias "

    ''' <summary>
    ''' Sums the configured social-welfare concepts into 49 and splits that sum into an exempt part,
    ''' capped at minimum wage times days, and a taxed part. DVIG, DVAC and DPEND must already hold
    ''' their totals.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As Object
                ' The day totals are stored in an Integer, so any fractional day total is rounded
                ' by the implicit conversion.
                Dim mDiasTrabajado As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim mSalarioMinimo As Double = CType(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO), Double)
                Dim mTopeExento As Double = mSalarioMinimo * mDiasTrabajado
                ' Cap example: minimum wage 200 times 15 days gives 3000, truncated toward zero to
                ' whole units.
                mTopeExento = Decimal.Truncate(mTopeExento)
                ' Each configured concept's Total is added onto whatever concept 49 already holds;
                ' the concept is not reset first.
                For Each mCONCEPTO In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(mCONCEPTO).Total
                Next
                ' Exempt is the smaller of the sum and the cap: a sum of 3500 with cap 3000 gives
                ' exempt 3000, and a sum of 2500 gives exempt 2500.
                Dim mExento As Double = IIf(.Item("49").Total <= mTopeExento, .Item("49").Total, mTopeExento)
                .Item("EX49").Total = mExento
                ' The exempt part feeds the EXEN total and the remainder (3500 - 3000 = 500) feeds
                ' PGR1; Exento and Gravado on concept 49 mirror the same split.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = mExento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "DIAS EFECTIVOS"

    ''' <summary>
    ''' Sets vacation days (DVAC), which DVIG later subtracts, so this must run before the
    ''' worked-days formula.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mDIAS As Integer = 0
        Try
            With mCONCEPTOS
                ' When captured, only a nonzero Cap1 is used; a captured zero leaves Total
                ' unchanged. When not captured, the worker's DiasVacaciones is used only if
                ' positive.
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    mDIAS = mTRABAJADOR.DiasVacaciones
                    If mDIAS > 0 Then
                        .Item("DVAC").Total = mDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-leave days (DPXP) from the global absence table for the period window.
    ''' Captured values short-circuit the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mFechaInicial, mFechaFinal As Date, mDIAS As Integer = 0
                With mPERIODO
                    ' A captured concept simply takes Cap1 and leaves the function, so no table
                    ' lookup happens.
                    If mCONCEPTOS.Item("DPXP").Capturado Then
                        mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Exit Function
                    End If
                    ' Parameter value "A" selects the period's cut dates as the window; any other
                    ' value uses the period's start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = .FechaCorteInicial
                        mFechaFinal = .FechaCorteFinal
                    Else
                        mFechaInicial = .FechaInicial
                        mFechaFinal = .FechaFinal
                    End If
                    ' A last movement inside the window moves its start forward; e.g. window 1 to
                    ' 15 with a last movement on the 10th becomes 10 to 15.
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                End With
                ' Filter matches the worker code (single quotes doubled so the DataTable
                ' expression stays valid), absence dates within the window and type 'PP'.
                Dim mFILTRO As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & _
                                         Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                Dim mAUSENTISMO() As DataRow = gdtAUSENTISMOSc.Select(mFILTRO)
                ' Each matching row counts as one day; the count is written to both Cap1 and
                ' Total, so a zero count clears both.
                mDIAS = mAUSENTISMO.Length
                .Item("DPXP").Cap1 = mDIAS
                .Item("DPXP").Total = mDIAS
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes worked days (DVIG). DVAC and DPXP must be set first, and DAUS and DINCAP subtract
    ''' from the result afterwards.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mDIAS As Integer = 0

        Try
            With mCONCEPTOS
                ' A nonzero Cap1 or a captured flag makes Cap1 the Total outright, so a captured
                ' zero yields zero days.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' When concept 50 is captured, worked days are fixed at 15 regardless of the
                    ' worker's data.
                    If .Item("50").Capturado Then
                        .Item("DVIG").Total = 15
                    Else
                        ' Whichever of the nested branches applies, the value is DiasTrabajados
                        ' minus the DVAC and DPXP totals; e.g. 15 - 2 - 1 = 12.
                        If gPARAMS02.PagoConfianza Then
                            If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                        End If
                    End If
                End If
                ' Negative results (e.g. 3 worked days with 4 vacation days) are clamped to 0 for
                ' every path above.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes absence days (DAUS); when captured it also takes the captured days out of DVIG, so
    ''' it must run after the worked-days formula.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    ' Total adds the captured days to the worker's own absence days, but only the
                    ' captured Cap1 is subtracted from DVIG: Cap1 2 and DiasAusentismo 1 give DAUS
                    ' 3 and DVIG 12 becomes 10.
                    .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                    ' No clamp is applied here, so DVIG can drop below zero if the captured days
                    ' exceed it.
                    CType(mCONCEPTOS("DVIG"), CLS_CONCEPTO).Total -= .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Rest days are copied straight from the worker with no capture override.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Captured incapacity days replace the worker's value and are subtracted from
                ' DVIG, e.g. Cap1 3 turns DVIG 12 into 9; uncaptured days come from the worker and
                ' leave DVIG untouched.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    CType(mCONCEPTOS("DVIG"), CLS_CONCEPTO).Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region
End Class
