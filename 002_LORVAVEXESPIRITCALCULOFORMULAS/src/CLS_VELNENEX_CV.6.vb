' Computes payroll concept values for one worker and one period by reading captured inputs
' (Cap1–Cap3), worker fields, global parameters and global absence tables, and writing results
' into entries of the shared concepts collection, keyed by code strings. None of the functions
' assigns a return value, so all results travel through the collection passed in. Several
' calculations read totals that other methods write. DVIG needs DVAC and DPXP first, 49 needs the
' day concepts, DINC adjusts DVIG afterwards, and REDO needs final TOTA/CHEQ and DEDU. Each method
' catches its own exceptions and shows them in a message box, leaving any totals already written
' in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

    'DIAS PAGADOS (AUSENTISMOS ACUMULADOS)
    Public Function d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero capture wins, checked in the order Cap1, Cap2, Cap3. Cap1 is taken as
        ' a day count and priced at the worker's daily salary, for example 3 × 250.00 = 750.00.
        ' Cap2 and Cap3 are taken as amounts as they stand. If all three are zero, Total keeps
        ' whatever it held before.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Inside the inner With, a leading dot refers to the worker (as in
                    ' .SueldoDiario), so the concepts collection must be named in full here.
                    If mCONCEPTOS.Item("65C").Cap1 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " + ex.Message)
        End Try
    End Function

    'LIBROS EN INGLES
    Public Function d_65D_LIBROS_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies the first non-zero of Cap1, Cap2, Cap3 into Total, in that priority order. When
        ' all three are zero, Total is left untouched rather than set to zero.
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
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " + ex.Message)
        End Try
    End Function

    'OTRAS DEDUCCIONES
    Public Function d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same first-non-zero priority (Cap1, then Cap2, then Cap3). An all-zero capture
        ' leaves Total unchanged.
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
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function

    'TARJETA DE SALUD
    Public Function d_65F_TARJETA_SALUD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority. An all-zero capture leaves the previous Total
        ' in place.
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
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " + ex.Message)
        End Try
    End Function

    'UNIFORMES
    Public Function d_65G_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, with no change when all three are zero.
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
            MessageBox.Show("d_65G_UNIFORMES_() : " + ex.Message)
        End Try
    End Function

    'POBLADO DE APOYO
    Public Function d_65H_POBLADO_APOYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, with no change when all three are zero.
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
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " + ex.Message)
        End Try
    End Function

    'CxC DE HERRAMIENTAS TRAB.
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Acts only when the concept was captured, and reads only Cap1; Cap2 and Cap3 are ignored.
        ' When the concept was not captured, Total is not touched at all.
        Try
            With mCONCEPTOS
                ' A captured concept with a zero Cap1 falls to the Else branch, which overwrites
                ' Total instead of leaving the earlier value.
                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = False
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " + ex.Message)
        End Try
    End Function

    'CxC DE TURIBONOS
    Public Function d_65J_CxC_TURIBONOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Follows the same shape as 65I: it acts only when captured, reads only Cap1, and replaces
        ' Total in the Else branch when Cap1 is zero.
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = False
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " + ex.Message)
        End Try
    End Function

    'FUNCIONARIOS Y EMPLEADO DE CONFIANZA
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Acts only when the concept was captured. Cap1 becomes the Total, and a zero Cap1
        ' explicitly resets Total to 0. The balances and annual collections it receives are not
        ' read here.
        Try
            If mCONCEPTOS.Item("66").Capturado Then
                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " + ex.Message)
        End Try
    End Function

    'CURSOS DE INGLES
    Public Function d_66A_CURSO_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, leaving Total unchanged when none is set.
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
            MessageBox.Show("d_66A_CURSO_INGLES_() : " + ex.Message)
        End Try
    End Function

    'CURSOS DE FRANCES
    Public Function d_66B_CURSO_FRANCES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, leaving Total unchanged when none is set.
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
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " + ex.Message)
        End Try
    End Function

    'DESC_CALZADO
    Public Function d_66C_DESC_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, leaving Total unchanged when none is set.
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
            MessageBox.Show("d_66C_DESC_CALZADO_() : " + ex.Message)
        End Try
    End Function

    'AJUSTE SUELDO NETO
    Public Function d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Uses the same Cap1 > Cap2 > Cap3 priority. The balances collection it receives is not
        ' read.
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
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " + ex.Message)
        End Try
    End Function
    'DESCUENTOS A VENTAS
    Public Function d_68_DESC_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, leaving Total unchanged when none is set.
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
            MessageBox.Show("d_68_DESC_VENTAS_() : " + ex.Message)
        End Try
    End Function

    'OTROS DESCUENTOS
    Public Function d_69_OTROS_DESCUENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same Cap1 > Cap2 > Cap3 priority, leaving Total unchanged when none is set.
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
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " + ex.Message)
        End Try
    End Function

    'REDO - REDONDEO
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the net amount to a whole unit and books the difference as REDO, which is also
        ' added to DEDU. Cash workers round TOTA, and everyone else rounds CHEQ. Because TOTA/CHEQ
        ' and DEDU are read and changed here, this must run after those are final.
        Dim mTOTAL As Double, mRedondeo As Double
        Try
            With mCONCEPTOS
                ' The comparison is case-insensitive and ignores surrounding spaces. Any other
                ' payment type, including an empty one, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so an exact .5 goes to the
                    ' even integer. For example, 1234.50 becomes 1234 with a REDO of 0.50, while
                    ' 1235.50 becomes 1236.
                    mTOTAL = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is original minus rounded, so rounding up gives a negative
                    ' REDO. For example, 1234.56 − 1235 = −0.44.
                    mRedondeo = .Item("TOTA").Total - mTOTAL
                    ' Rounding to two decimals removes floating-point residue from the
                    ' subtraction. For example, −0.4399999… is stored as −0.44.
                    mRedondeo = Math.Round(mRedondeo, 2)
                    .Item("REDO").Total = mRedondeo
                    .Item("TOTA").Total = mTOTAL
                    ' Adding the signed REDO keeps DEDU consistent with the rounded total. On a
                    ' second run the total is already whole, so REDO is 0 and DEDU does not
                    ' change.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Works the same way as the cash branch, but rounds the CHEQ total. For
                    ' example, 980.30 becomes 980 and REDO is 0.30.
                    mTOTAL = Math.Round(.Item("CHEQ").Total, 0)
                    mRedondeo = .Item("CHEQ").Total - mTOTAL
                    mRedondeo = Math.Round(mRedondeo, 2)
                    .Item("REDO").Total = mRedondeo
                    .Item("CHEQ").Total = mTOTAL
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function

    'DAGU DIAS_AGUINALDO
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies Cap1 into Total only when the concept was captured, even if Cap1 is zero.
        ' Otherwise Total is not changed. Because the innermost With is the concepts collection,
        ' .Item resolves to it.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    'DPTU DIAS_PTU
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Follows the same rule as DAGU: a captured concept copies Cap1, including zero, and an
        ' uncaptured one leaves Total alone.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function

    'PREVISION SOCIAL
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits concept 49 into an exempt and a taxable part. The exempt part is capped by a
        ' daily base times the worker's days, and the results are posted to EX49, EXEN and PGR1.
        Dim VNExentoTotal As Double
        Dim cnp As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Adds valid, vacation, DPEND and paternity days, so those day concepts
                        ' must already be computed. The sum is stored as an Integer.
                        Dim VDias As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DPXP").Total
                        ' Uses the UMA daily value only when AplicaUma is exactly "SI", an exact,
                        ' case-sensitive match. Anything else uses the minimum wage value.
                        Dim diario As Double = IIf(mCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vntotaPs As Double = diario * VDias
                        ' Truncates toward zero to a whole amount. For example, a base of 108.57 ×
                        ' 15 days = 1628.55 gives a cap of 1628.
                        vntotaPs = CDbl(Decimal.Truncate(vntotaPs))

                        ' Reads the list of concept keys whose totals are pooled into 49, taken
                        ' from global parameters.
                        Dim cnpSocial As String = gPARAMS02.ConceptosPrevisionSocial
                        ' Each comma-separated entry of the string is used as a concept key, and its total is
                        ' added onto whatever 49 already holds.
                        For Each cnp In cnpSocial.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                            ' Keys are trimmed and empty entries are dropped, so "A, B,,C" uses A,
                            ' B and C. Running this method twice adds these totals again.
                            .Item("49").Total += .Item(CStr(cnp).Trim).Total
                        Next
                        ' Takes the smaller of the pooled total and the cap. For example, a total
                        ' of 2000 with a cap of 1628 gives an exempt amount of 1628.
                        VNExentoTotal = IIf(.Item("49").Total <= vntotaPs, .Item("49").Total, vntotaPs)
                        .Item("EX49").Total = VNExentoTotal

                        ' Both lines accumulate with +=. Continuing the example, EXEN grows by
                        ' 1628 and PGR1 grows by the taxable remainder of 372.
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                        .Item("49").Exento = VNExentoTotal
                        ' Gravado is computed as Total minus the value just stored in Exento, so
                        ' the two always sum to Total.
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    'DVAC DIAS_VACACIONES
    Public Function c_DVAC_DIAS_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured concept uses Cap1 only when it is non-zero, so a captured zero leaves the old
        ' Total. An uncaptured concept takes the worker's vacation days, but only when that count
        ' is positive.
        Dim VnDiasVaciones As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVAC").Capturado = True Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            VnDiasVaciones = mTRABAJADOR.DiasVacaciones
                            If VnDiasVaciones > 0 Then
                                .Item("DVAC").Total = VnDiasVaciones
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function

    'DPXP DIAS_PERMISO_PATERNIDAD
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity-leave absence rows for the worker within a date window. A captured
        ' value is taken from Cap1 instead and skips the query. This is Overridable, so subclasses
        ' can replace the counting.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasAusentismo As Integer = 0
                        Dim StrSql1 As String
                        Dim selectDT As DataRow()
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            ' Exiting here means a captured Cap1 is never overwritten by the query
                            ' result.
                            Exit Function
                        End If

                        Dim fcinicial As Date
                        Dim fcfinal As Date

                        ' A cut type of "A" uses the period's cut dates; any other value uses the
                        ' period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fcinicial = .FechaCorteInicial
                            fcfinal = .FechaCorteFinal
                        Else
                            fcinicial = .FechaInicial
                            fcfinal = .FechaFinal
                        End If
                        ' If the worker's last movement falls inside the window, counting starts
                        ' from that date, so earlier absences are excluded.
                        If (mTRABAJADOR.FechaUltimoMov >= fcinicial) And (mTRABAJADOR.FechaUltimoMov <= fcfinal) Then
                            fcinicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Builds a DataTable filter expression. Single quotes in the worker key
                        ' are doubled so the key stays a valid string literal in the expression.
                        StrSql1 = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") &
                                    "') and (fha194>='" & Format(fcinicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fcfinal, "dd/MM/yyyy") &
                                    "') and (tipo ='PP')"
                        selectDT = gdtAUSENTISMOSc.Select(StrSql1)
                        ' Each matching row counts as one day, so the day count is simply the
                        ' number of rows.
                        DiasAusentismo = selectDT.Length
                        ' Cap1 is overwritten with the computed count as well as Total, so the
                        ' captured field ends up holding the query result.
                        mCONCEPTOS.Item("DPXP").Cap1 = DiasAusentismo
                        mCONCEPTOS.Item("DPXP").Total = DiasAusentismo

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    'DVIG DIAS_TRABAJADOR
    Public Function c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When not captured, valid days are the days worked minus vacation and paternity days. For
        ' example, 15 − (3 + 2) = 10. DVAC and DPXP must therefore be computed first.
        Dim DiasAusentismo As Integer = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DVIG").Capturado = True Then
                            ' A captured zero leaves Total as it was, the same rule DVAC follows.
                            If mCONCEPTOS.Item("DVIG").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Cap1
                            End If
                        Else
                            mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                        End If

                        ' The clamp applies to both branches. For example, 5 − (4 + 3) = −2
                        ' becomes 0.
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error message includes the worker key, unlike most of the other handlers.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    'DAUS DIAS_AUSENTISMO
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts absence rows for the worker in two groups of type codes (F/S/P and O/R) and
        ' stores their sum as DAUS, replacing any earlier value. This is Overridable.
        Dim dfaltas As Integer
        Dim dotros As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim StrSql As String
                        Dim selectDT As DataRow()
                        dfaltas = 0
                        dotros = 0

                        Dim fecha As Date
                        ' The last-movement test uses the period's start and end dates. When it
                        ' fails, the window starts at the cut start date instead.
                        If (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                            fecha = mTRABAJADOR.FechaUltimoMov
                        Else
                            fecha = mPERIODO.FechaCorteInicial
                        End If

                        ' The window always ends at the cut end date. The worker key has its
                        ' quotes doubled, as in the DPXP filter.
                        StrSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
                        selectDT = gdtFALTAS.Select(StrSql)
                        dfaltas = selectDT.Length

                        StrSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
                        selectDT = gdtFALTAS.Select(StrSql)
                        dotros = selectDT.Length

                        ' Each row counts as one day. For example, 2 rows in the first group plus
                        ' 1 in the second gives a DAUS of 3.
                        mCONCEPTOS.Item("DAUS").Total = dfaltas + dotros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    'DDESC DIAS_DESCANSO
    Public Function c_DDESC_DIAS_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Always overwrites DDESC with the worker's rest days, ignoring any captured value.
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function

    'DINC DIAS_INCAPACIDAD
    Public Function c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured concept, or any non-zero Cap1, uses Cap1 and subtracts it from DVIG, so this
        ' must run after DVIG. For example, a DVIG of 10 minus 3 gives 7. No clamp applies here,
        ' so DVIG can drop below zero.
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    ' In the uncaptured case, the worker's incapacity days are recorded but DVIG
                    ' is not reduced.
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function

End Class
