' Payroll concept calculations for holiday work, double shifts, overtime on holidays, the Sunday
' premium, vacations and the vacation premium. Each p_ method looks up its concept by key in the
' CLS_COLLECTION_CONCEPTOS it receives and sets Total, then splits it into Exento and Gravado
' using caps built from MOD_FUNCIONES.GetSalarioMinimo_. Some methods also add to the shared
' running concepts "PGR1" (taxed amounts) and "EXEN" (exempt amounts), and the vacation methods
' read and write "DVAC". Call order matters: p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads the totals
' of "20" and "20A", so the vacation methods must run before it. Errors are caught and shown in a
' message box instead of being passed to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

    Public Overridable Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim datVariable As DateTime
        Dim dblSalarioMinimo As Double
        Dim dblTopeSalarioMinimo As Double
        ' Declared by upper bound, so there are four slots. Slot 0 holds the full amount, slot 1
        ' the part inside the exemption cap and slot 2 the part above it.
        Dim dblImporte(3) As Double
        Dim mTRABAJADORaux As CLS_TRABAJADORc
        Dim mPERIODOaux As CLS_PERIODO
        Dim drEstos() As DataRow
        Dim sCriterio As String
        Dim dblSueldoDiario As Double

        Try

            mTRABAJADORaux = mTRABAJADOR
            mPERIODOaux = mPERIODO

            ' GetSalarioMinimo_ takes the worker and the period, and its result sets both the
            ' full-exemption threshold and the cap.
            dblSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADORaux, mPERIODOaux)
            ' The cap is five minimum wages per unit of nExentos. For example, a minimum of 100
            ' with nExentos 2 gives a cap of 1000.
            dblTopeSalarioMinimo = dblSalarioMinimo * 5 * nExentos

            dblSueldoDiario = mTRABAJADORaux.SueldoDiario

            ' The holiday lookup runs only when the worker has a movement inside the period.
            ' Otherwise the current SueldoDiario is used unchanged.
            If mTRABAJADORaux.MovimientoEnPeriodoActual(mTRABAJADORaux, mPERIODOaux.FechaInicial, mPERIODOaux.FechaFinal) Then
                If Not gdtFESTIVOS Is Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                    If mPERIODOaux.FechaCorteInicial.Month = mPERIODOaux.FechaCorteFinal.Month Then
                        ' The cut dates fall in one month, so a single day range is enough. For
                        ' example, a cut from 1 to 15 March gives "mes = 3 AND dia >= 1 AND dia <=
                        ' 15".
                        sCriterio = "mes = " & mPERIODOaux.FechaCorteInicial.Month & " AND dia >= " & mPERIODOaux.FechaCorteInicial.Day & " AND dia <= " & mPERIODOaux.FechaCorteFinal.Day
                    Else
                        ' The cut crosses a month boundary, so the tail of the first month is ORed
                        ' with the head of the last. For example, 25 Jan to 7 Feb matches days 25
                        ' and later of month 1, or days 7 and earlier of month 2.
                        sCriterio = "(mes = " & mPERIODOaux.FechaCorteInicial.Month & " AND dia >= " & mPERIODOaux.FechaCorteInicial.Day & ") OR (mes = " & mPERIODOaux.FechaCorteFinal.Month & " AND dia <= " & mPERIODOaux.FechaCorteFinal.Day & ")"
                    End If
                    ' DataTable.Select applies the text filter to the shared holiday table. Only
                    ' the first matching row is used below.
                    drEstos = gdtFESTIVOS.Select(sCriterio)
                    If drEstos.Length > 0 Then
                        ' The date is built from the day and month, taking the year of the cut
                        ' date that falls in the same month.
                        datVariable = New DateTime(If(CInt(drEstos(0).Item("mes")) = mPERIODOaux.FechaCorteInicial.Month, mPERIODOaux.FechaCorteInicial.Year, mPERIODOaux.FechaCorteFinal.Year), CInt(drEstos(0).Item("mes")), CInt(drEstos(0).Item("dia")))
                        ' When the holiday falls on or before the worker's modification date, the
                        ' holiday is paid at the salary in force before that change.
                        If datVariable <= mTRABAJADORaux.FechaModificacion Then
                            dblSueldoDiario = mTRABAJADORaux.SalarioAnterior
                        End If
                    End If
                End If
            End If


            ' Holiday work is paid at double the daily wage. For example, a daily wage of 200 for
            ' 3 days gives 1200.
            dblImporte(0) = dblSueldoDiario * 2 * Dias

            ' A worker earning no more than the minimum wage has the whole amount in slot 1, and
            ' slot 2 stays 0.
            If mTRABAJADORaux.SueldoDiario <= dblSalarioMinimo Then
                dblImporte(1) = dblImporte(0)
            Else
                ' MontoAnterior counts against the same cap, so half of the amount plus what was
                ' already exempted must fit. If it fits, the amount is split half and half.
                If ((dblImporte(0) / 2) + MontoAnterior) <= dblTopeSalarioMinimo Then

                    dblImporte(1) = (dblImporte(0) / 2)
                    dblImporte(2) = (dblImporte(0) / 2)
                Else
                    ' When the half does not fit, slot 1 takes only the room left under the cap
                    ' and slot 2 takes the rest. With 1200, a cap of 500 and MontoAnterior 0, slot
                    ' 1 is 500 and slot 2 is 700.
                    dblImporte(1) = dblTopeSalarioMinimo - MontoAnterior
                    dblImporte(2) = dblImporte(0) - dblTopeSalarioMinimo + MontoAnterior
                End If
            End If

            Return dblImporte

        Catch ex As Exception
            ' After the message the function reaches its end without a Return, so the caller
            ' receives Nothing instead of an array.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    Function p_13_TurnosDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Try
            oConcepto = mCONCEPTOS.Item("13")
            ' For a captured concept the first non-zero capture wins. Cap1 is a count multiplied
            ' by double the daily wage, while Cap2 and Cap3 are used as direct amounts. When the
            ' concept is not captured, the existing Total is kept.
            If oConcepto.Capturado = True Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
            End If
            ' The whole double-shift total is taxed.
            oConcepto.Exento = 0
            oConcepto.Gravado = oConcepto.Total - oConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_13_TurnosDobles : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dblTiempoExtraFestivo As Double
        Dim oConcepto As CLS_CONCEPTO
        Dim dblImporte As Double
        Dim oTiempoExtra As CLS_TIEMPoEXTRA
        Dim dblSalarioMinimo As Double
        Dim dblTopeSalarioMinimo As Double
        Dim dblFactorDescuentoCapturado As Double

        Try
            oConcepto = mCONCEPTOS.Item("17")
            dblSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' The factor is fixed at 1, so the cap here is five minimum wages.
            dblFactorDescuentoCapturado = 1
            dblTopeSalarioMinimo = dblSalarioMinimo * 5 * dblFactorDescuentoCapturado
            If oConcepto.Capturado = True Then
                ' Same capture precedence as concept 13: Cap1 is a count at double the daily wage,
                ' and Cap2 or Cap3 are direct amounts.
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                ' When nothing was captured, the holiday overtime is taken from the overtime
                ' collection. FestivoActual is summed over every entry.
                For Each oTiempoExtra In mTIEMPoEXTRA
                    dblTiempoExtraFestivo = dblTiempoExtraFestivo + oTiempoExtra.FestivoActual
                Next
                ' The summed quantity is written back into Cap1 so that the concept shows the
                ' quantity that produced the Total.
                oConcepto.Cap1 = dblTiempoExtraFestivo
                oConcepto.Total = mTRABAJADOR.SueldoDiario * 2 * dblTiempoExtraFestivo
            End If
            ' At or below the minimum wage the whole total is exempt. In this branch Gravado is
            ' not assigned.
            If mTRABAJADOR.SueldoDiario <= dblSalarioMinimo Then
                oConcepto.Exento = oConcepto.Total
            Else
                ' Above the minimum wage, half the total is exempt up to the cap. For example,
                ' with a minimum of 100 the cap is 500, so a total of 1200 has a half of 600,
                ' giving Exento 500 and Gravado 700.
                If oConcepto.Total * 0.5 <= dblTopeSalarioMinimo Then
                    oConcepto.Exento = oConcepto.Total * 0.5
                    oConcepto.Gravado = oConcepto.Total - oConcepto.Exento
                Else
                    oConcepto.Exento = dblTopeSalarioMinimo
                    oConcepto.Gravado = oConcepto.Total - oConcepto.Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function

    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalarioMinimo As Double
        Dim NoPagaPrimaDominical() As String
        Dim NoPagaPrimaDominicalDepto() As String
        Dim NoPagaPrimaDominicalPuesto() As String
        Dim I As Integer
        Dim N As Integer

        Dim mTRABAJADORaux As CLS_TRABAJADORc
        Dim mPERIODOaux As CLS_PERIODO
        Dim mCONCEPTOSaux As CLS_COLLECTION_CONCEPTOS

        Dim dblNoPrimas As Double

        Try
            mTRABAJADORaux = mTRABAJADOR
            mPERIODOaux = mPERIODO
            mCONCEPTOSaux = mCONCEPTOS

            ' Cap1 is replaced by the count returned for the worker's Clave, so any Cap1 value set
            ' before this call is overwritten.
            dblNoPrimas = Get_No_Primas_(mTRABAJADORaux.Clave)
            mCONCEPTOSaux.Item("19").Cap1 = dblNoPrimas

            ' The calculation runs when there is a count in Cap1 or Cap2, or when the concept is
            ' flagged as captured.
            If mCONCEPTOSaux.Item("19").Cap1 <> 0 Or mCONCEPTOSaux.Item("19").Cap2 <> 0 Or mCONCEPTOSaux.Item("19").Capturado = True Then
                ' A Cap2 count takes priority over Cap1. The Cap2 path skips the exclusion lists
                ' and the rest-day check used in the Cap1 path.
                If mCONCEPTOSaux.Item("19").Cap2 <> 0 Then
                    ' The total is the count multiplied by the daily wage and by the
                    ' PrimaDominical rate from the parameters.
                    mCONCEPTOSaux.Item("19").Total = mCONCEPTOSaux.Item("19").Cap2 * mTRABAJADORaux.SueldoDiario * gPARAMS02.PrimaDominical
                    SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADORaux, mPERIODOaux)
                    ' One minimum wage per counted Sunday is exempt, and the excess is added to
                    ' "PGR1". For example, 2 Sundays at a daily wage of 1000 with a rate of 0.25
                    ' give 500. With a minimum of 100 the exempt part is 200 and 300 is taxed.
                    If mCONCEPTOSaux.Item("19").Total > SalarioMinimo * mCONCEPTOSaux.Item("19").Cap2 Then
                        mCONCEPTOSaux.Item("EX19").Total = SalarioMinimo * mCONCEPTOSaux.Item("19").Cap2
                        mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + (mCONCEPTOSaux.Item("19").Total - SalarioMinimo * mCONCEPTOSaux.Item("19").Cap2)
                        mCONCEPTOSaux.Item("19").Exento = SalarioMinimo * mCONCEPTOSaux.Item("19").Cap2
                        mCONCEPTOSaux.Item("19").Gravado = mCONCEPTOSaux.Item("19").Total - mCONCEPTOSaux.Item("19").Exento
                    Else
                        mCONCEPTOSaux.Item("EX19").Total = mCONCEPTOSaux.Item("19").Total
                        mCONCEPTOSaux.Item("19").Exento = mCONCEPTOSaux.Item("19").Total
                        mCONCEPTOSaux.Item("19").Gravado = mCONCEPTOSaux.Item("19").Total - mCONCEPTOSaux.Item("19").Exento
                    End If
                Else
                    If mCONCEPTOSaux.Item("19").Cap1 <> 0 Then
                        '-- No paga Prima Dominical

                        NoPagaPrimaDominical = gPARAMS02.NoPagaPrimaDominicalTT.Split(",")
                        ' These parameters are comma-separated lists. Entries are compared exactly
                        ' as split, and only the worker's value is trimmed.
                        NoPagaPrimaDominicalDepto = gPARAMS02.NoPagaPrimaDominicalDepto.Split(",")
                        NoPagaPrimaDominicalPuesto = gPARAMS02.NoPagaPrimaDominicalPuesto.Split(",")
                        ' A match on worker type, department or position leaves the function at
                        ' once. The totals are not set, and "EXEN" is not updated.
                        For I = 0 To UBound(NoPagaPrimaDominical)
                            If NoPagaPrimaDominical(I) = mTRABAJADOR.TipoTrabajador.Trim() Then
                                Exit Function
                            End If
                        Next
                        For I = 0 To UBound(NoPagaPrimaDominicalDepto)
                            If NoPagaPrimaDominicalDepto(I) = mTRABAJADOR.ClaveDepartamento.Trim() Then
                                Exit Function
                            End If
                        Next
                        For I = 0 To UBound(NoPagaPrimaDominicalPuesto)
                            If NoPagaPrimaDominicalPuesto(I) = mTRABAJADOR.ClavePuesto.Trim() Then
                                Exit Function
                            End If
                        Next

                        ' A worker whose first or second rest day is "DOMINGO" gets no Sunday
                        ' premium from the Cap1 path.
                        If mTRABAJADORaux.Descanso1.Trim() = "DOMINGO" Or mTRABAJADORaux.Descanso2.Trim() = "DOMINGO" Then
                            Exit Function
                        End If

                        mCONCEPTOSaux.Item("19").Total = mCONCEPTOSaux.Item("19").Cap1 * mTRABAJADORaux.SueldoDiario * gPARAMS02.PrimaDominical
                        SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADORaux, mPERIODOaux)
                        ' Same split as the Cap2 path, using the Cap1 count to size the exempt
                        ' part.
                        If mCONCEPTOSaux.Item("19").Total > SalarioMinimo * mCONCEPTOSaux.Item("19").Cap1 Then
                            mCONCEPTOSaux.Item("EX19").Total = SalarioMinimo * mCONCEPTOSaux.Item("19").Cap1
                            mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + (mCONCEPTOSaux.Item("19").Total - SalarioMinimo * mCONCEPTOSaux.Item("19").Cap1)
                            mCONCEPTOSaux.Item("19").Exento = SalarioMinimo * mCONCEPTOSaux.Item("19").Cap1
                            mCONCEPTOSaux.Item("19").Gravado = mCONCEPTOSaux.Item("19").Total - mCONCEPTOSaux.Item("19").Exento
                        Else
                            mCONCEPTOSaux.Item("EX19").Total = mCONCEPTOSaux.Item("19").Total
                            mCONCEPTOSaux.Item("19").Exento = mCONCEPTOSaux.Item("19").Total
                            mCONCEPTOSaux.Item("19").Gravado = mCONCEPTOSaux.Item("19").Total - mCONCEPTOSaux.Item("19").Exento
                        End If
                    End If
                End If
            End If
            ' "EX19" is added to the running exempt total only when no early exit happened. When
            ' neither branch ran, "EX19" keeps whatever value it already had.
            mCONCEPTOSaux.Item("EXEN").Total = mCONCEPTOSaux.Item("EXEN").Total + mCONCEPTOSaux.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    Public Function p_20_Vacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORaux As CLS_TRABAJADORc
        Dim mCONCEPTOSaux As CLS_COLLECTION_CONCEPTOS

        Try
            mTRABAJADORaux = mTRABAJADOR
            mCONCEPTOSaux = mCONCEPTOS

            ' The first non-zero source wins. Cap1 days are paid at the daily wage and copied into
            ' "DVAC".Cap1. Cap2 and Cap3 are direct amounts. Otherwise "DVAC".Total is used as a
            ' day count.
            If mCONCEPTOSaux.Item("20").Cap1 <> 0 Then
                mCONCEPTOSaux.Item("20").Total = mCONCEPTOSaux.Item("20").Cap1 * mTRABAJADORaux.SueldoDiario
                mCONCEPTOSaux.Item("DVAC").Cap1 = mCONCEPTOSaux.Item("20").Cap1
            ElseIf mCONCEPTOSaux.Item("20").Cap2 <> 0 Then
                mCONCEPTOSaux.Item("20").Total = mCONCEPTOSaux.Item("20").Cap2
            ElseIf mCONCEPTOSaux.Item("20").Cap3 <> 0 Then
                mCONCEPTOSaux.Item("20").Total = mCONCEPTOSaux.Item("20").Cap3
            ElseIf mCONCEPTOSaux.Item("DVAC").Total > 0 Then
                mCONCEPTOSaux.Item("20").Total = mTRABAJADORaux.SueldoDiario * mCONCEPTOSaux.Item("DVAC").Total
            End If
            ' The vacation total is added to "PGR1" in every case, even when no branch above set
            ' it, and none of it is exempt.
            mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + mCONCEPTOSaux.Item("20").Total
            mCONCEPTOSaux.Item("20").Exento = 0
            mCONCEPTOSaux.Item("20").Gravado = mCONCEPTOSaux.Item("20").Total - mCONCEPTOSaux.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORaux As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSaux As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim dblVacacionesProporcionales As Double
        Dim intDiasDevengamiento As Integer
        Dim dblPrestacionProporcional As Double
        Dim dblTmp As Double
        Dim dblDiasVacaciones As Double
        Dim datEsteAniversario As Date

        Try

            ' A captured concept uses Cap1 days at the daily wage or a Cap2 amount, adds to
            ' "PGR1", and returns before the proportional calculation.
            If mCONCEPTOSaux.Item("20A").Capturado = True Then
                If mCONCEPTOSaux.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSaux.Item("20A").Total = mCONCEPTOSaux.Item("20A").Cap1 * mTRABAJADORaux.SueldoDiario
                ElseIf mCONCEPTOSaux.Item("20A").Cap2 <> 0 Then
                    mCONCEPTOSaux.Item("20A").Total = mCONCEPTOSaux.Item("20A").Cap2
                Else
                    mCONCEPTOSaux.Item("20A").Total = 0
                End If
                mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + mCONCEPTOSaux.Item("20A").Total
                mCONCEPTOSaux.Item("20A").Exento = 0
                mCONCEPTOSaux.Item("20A").Gravado = mCONCEPTOSaux.Item("20A").Total - mCONCEPTOSaux.Item("20A").Exento
                Exit Function
            End If
            ' Accrual starts at the last anniversary of the hire date. If the termination date
            ' comes before that anniversary, the start moves back one year so that it precedes the
            ' termination.
            datEsteAniversario = fnUltimoAniversario(mTRABAJADORaux.FechaIngreso)
            If mTRABAJADORaux.FechaBaja < datEsteAniversario Then
                datEsteAniversario = DateAdd(DateInterval.Year, -1, datEsteAniversario)
            End If
            ' The day count includes both ends. For example, an anniversary on 1 March and
            ' termination on 30 March give 30 days.
            intDiasDevengamiento = DateDiff(DateInterval.Day, datEsteAniversario, mTRABAJADORaux.FechaBaja) + 1
            dblDiasVacaciones = mTRABAJADORaux.PrestacionVacaciones
            ' The yearly vacation entitlement is spread per calendar day. For example, 12 days
            ' over 30 accrued days gives about 0.986 days, and at a daily wage of 400 that is
            ' about 394.52.
            dblPrestacionProporcional = dblDiasVacaciones / 365
            dblVacacionesProporcionales = dblPrestacionProporcional * intDiasDevengamiento
            dblTmp = dblVacacionesProporcionales * mTRABAJADORaux.SueldoDiario

            '-- Primal vacacional


            dblTmp = (dblTmp + (mCONCEPTOSaux.Item("20A").Total)) * (mTRABAJADORaux.PrestacionPrimaVacacional / 100)

            ' Cap1 records the proportional days, and Total and "PGR1" both use days multiplied by
            ' the daily wage. The amount is fully taxed.
            mCONCEPTOSaux.Item("20A").Cap1 = dblVacacionesProporcionales
            mCONCEPTOSaux.Item("20A").Total = dblVacacionesProporcionales * mTRABAJADORaux.SueldoDiario
            mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + (dblVacacionesProporcionales * mTRABAJADORaux.SueldoDiario)
            mCONCEPTOSaux.Item("20A").Exento = 0
            mCONCEPTOSaux.Item("20A").Gravado = mCONCEPTOSaux.Item("20A").Total - mCONCEPTOSaux.Item("20A").Exento

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_20A_VacacionesProporcion : " & ex.Message)
            ' On error the caller receives Nothing.
            Return Nothing
        End Try
    End Function

    Public Overridable Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSaux As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSaux = mCONCEPTOS
            ' For a captured concept, Cap1 days are paid at the daily wage, and "DVAC".Cap1
            ' mirrors "20A".Cap1 in both branches. Without a capture, "DVAC".Total is read as the
            ' day count.
            If mCONCEPTOSaux.Item("20A").Capturado = True Then
                If mCONCEPTOSaux.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSaux.Item("20A").Total = (mCONCEPTOSaux.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                    mCONCEPTOSaux.Item("DVAC").Cap1 = mCONCEPTOSaux.Item("20A").Cap1
                Else
                    mCONCEPTOSaux.Item("20A").Total = 0
                    mCONCEPTOSaux.Item("DVAC").Cap1 = mCONCEPTOSaux.Item("20A").Cap1
                End If
            Else
                mCONCEPTOSaux.Item("20A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOSaux.Item("DVAC").Total
            End If
            ' The amount is added to "PGR1" and treated as fully taxed.
            mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + mCONCEPTOSaux.Item("20A").Total
            mCONCEPTOSaux.Item("20A").Exento = 0
            mCONCEPTOSaux.Item("20A").Gravado = mCONCEPTOSaux.Item("20A").Total - mCONCEPTOSaux.Item("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORaux As CLS_TRABAJADORc
        Dim mPERIODOaux As CLS_PERIODO
        Dim mCONCEPTOSaux As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTOSANUALESaux As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOSaux = mCONCEPTOS
            mTRABAJADORaux = mTRABAJADOR
            mPERIODOaux = mPERIODO
            mCONCEPTOSANUALESaux = mCONCEPTOSANUALES

            ' "P" selects the proportional method and "A" the anniversary method. Any other value
            ' leaves concept 21 untouched.
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORaux, mPERIODOaux, mCONCEPTOSaux, mCONCEPTOSANUALESaux)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADORaux, mPERIODOaux, mCONCEPTOSaux, mCONCEPTOSANUALESaux)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORaux As CLS_TRABAJADORc
        Dim mPERIODOaux As CLS_PERIODO
        Dim mCONCEPTOSaux As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTOSANUALESaux As CLS_COLLECTION_CONCEPTOS
        Dim dblSalarioMinimo As Double
        Dim oConceptoAcum As CLS_CONCEPTO
        Dim dblImporte As Double
        Dim dblPrimaVac As Double

        Try

            mCONCEPTOSaux = mCONCEPTOS
            mTRABAJADORaux = mTRABAJADOR
            mPERIODOaux = mPERIODO
            mCONCEPTOSANUALESaux = mCONCEPTOSANUALES

            ' The exemption limit for the vacation premium is fifteen minimum wages.
            dblSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADORaux, mPERIODOaux) * 15

            If mCONCEPTOSaux.Item("21").Capturado = True Then
                If mCONCEPTOSaux.Item("21").Cap1 <> 0 Then
                    ' For a captured concept, Cap1 days get 25% of the daily wage and Cap2 is a
                    ' direct amount. Cap3 is a percentage applied to the "20" plus "20A" totals.
                    mCONCEPTOSaux.Item("21").Total = mCONCEPTOSaux.Item("21").Cap1 * mTRABAJADORaux.SueldoDiario * 0.25
                ElseIf mCONCEPTOSaux.Item("21").Cap2 <> 0 Then
                    mCONCEPTOSaux.Item("21").Total = mCONCEPTOSaux.Item("21").Cap2
                ElseIf mCONCEPTOSaux.Item("21").Cap3 <> 0 Then
                    mCONCEPTOSaux.Item("21").Total = (mCONCEPTOSaux.Item("20").Total + mCONCEPTOSaux.Item("20A").Total) * (mCONCEPTOSaux.Item("21").Cap3 / 100)
                Else
                    mCONCEPTOSaux.Item("21").Total = 0
                End If
            Else
                ' Without a capture the premium is 25% of the vacation totals, so concepts "20"
                ' and "20A" must already be computed.
                mCONCEPTOSaux.Item("21").Total = (mCONCEPTOSaux.Item("20").Total + mCONCEPTOSaux.Item("20A").Total) * 0.25
            End If

            ' With an annual collection, the exemption left for the year is the limit minus the
            ' "EX21" amount already accumulated this year. At the start of the year the full limit
            ' is available.
            If Not mCONCEPTOSANUALESaux Is Nothing Then
                oConceptoAcum = mCONCEPTOSANUALESaux.Item("EX21")
                If mPERIODOaux.IsAnioInicio Then
                    dblPrimaVac = dblSalarioMinimo
                ElseIf dblSalarioMinimo.ToString = oConceptoAcum.AcumuladoAnual.ToString Then
                    dblPrimaVac = 0
                Else
                    dblPrimaVac = dblSalarioMinimo - oConceptoAcum.AcumuladoAnual
                End If
                ' When the accumulated amount exceeds the limit, the remaining exemption is
                ' clamped to 0.
                If dblPrimaVac < 0 Then
                    dblPrimaVac = 0
                End If

                ' When the remaining room covers the whole premium, all of it is exempt. Otherwise
                ' only the remaining room is exempt. For example, a limit of 1500 with 1200
                ' accumulated leaves 300, so a total of 500 has 300 exempt and 200 added to
                ' "PGR1".
                If dblPrimaVac > mCONCEPTOSaux.Item("21").Total Then

                    mCONCEPTOSaux.Item("EX21").Total = mCONCEPTOSaux.Item("21").Total
                    mCONCEPTOSaux.Item("21").Exento = mCONCEPTOSaux.Item("21").Total
                    mCONCEPTOSaux.Item("21").Gravado = mCONCEPTOSaux.Item("21").Total - mCONCEPTOSaux.Item("21").Exento

                ElseIf dblPrimaVac > 0 Then

                    mCONCEPTOSaux.Item("EX21").Total = dblPrimaVac
                    mCONCEPTOSaux.Item("PGR1").Total = mCONCEPTOSaux.Item("PGR1").Total + (mCONCEPTOSaux.Item("21").Total - dblPrimaVac)
                    mCONCEPTOSaux.Item("21").Exento = dblPrimaVac
                    mCONCEPTOSaux.Item("21").Gravado = mCONCEPTOSaux.Item("21").Total - mCONCEPTOSaux.Item("21").Exento

                Else

                    ' When no room remains, 0.01 is recorded as exempt while Gravado is set to the
                    ' full total.
                    mCONCEPTOSaux.Item("EX21").Total = 0.01
                    mCONCEPTOSaux.Item("21").Exento = 0.01
                    mCONCEPTOSaux.Item("21").Gravado = mCONCEPTOSaux.Item("21").Total

                End If
            Else
                ' Without an annual collection, each payment is capped on its own at fifteen
                ' minimum wages.
                If mCONCEPTOSaux.Item("21").Total > dblSalarioMinimo Then
                    mCONCEPTOSaux.Item("EX21").Total = dblSalarioMinimo
                    mCONCEPTOSaux.Item("21").Exento = dblSalarioMinimo
                    mCONCEPTOSaux.Item("21").Gravado = mCONCEPTOSaux.Item("21").Total - mCONCEPTOSaux.Item("21").Exento
                Else
                    mCONCEPTOSaux.Item("EX21").Total = mCONCEPTOSaux.Item("21").Total
                    mCONCEPTOSaux.Item("21").Exento = mCONCEPTOSaux.Item("21").Total
                    mCONCEPTOSaux.Item("21").Gravado = mCONCEPTOSaux.Item("21").Total - mCONCEPTOSaux.Item("21").Exento
                End If
            End If
            ' Whichever branch ran, the "EX21" amount is added to the running exempt total.
            mCONCEPTOSaux.Item("EXEN").Total = mCONCEPTOSaux.Item("EXEN").Total + mCONCEPTOSaux.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

End Class
End Namespace
