' Payroll concept formulas for one worker and period: each p_ method reads a concept's capture
' fields (Capturado, Cap1, Cap2, Cap3) from the collection passed in and writes its Total, Exento
' and Gravado. Many methods also add into running concepts such as PGR1, EX10 and EXEN, or assign
' EX17, EX18 and EX19. Exempt caps are daily UMA or minimum-wage values from gPARAMS02. Because
' the accumulators grow with +=, each method must run once per calculation, and p_10C must follow
' concepts 10, 17 and 18. Errors are shown in a message box, not rethrown.
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO
#Region "AGUINALDO & PRIMA VACACIONAL"
    ''' <summary>
    ''' Splits double pay for Dias days into a five-slot array: 0 total, 1 exempt, 2 taxable, 3
    ''' running exempt including AcumEx. Slot 4 is never written. With Dias at or below zero every
    ''' slot stays 0. If anything throws, the message is shown and the function returns Nothing, so
    ''' a caller indexing the result must allow for that.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim SD As Double, TopeEx As Double, Base17x As Double()
            ReDim Base17x(4)
            If Dias > 0 Then
                ' ExentoUMA picks the UMA as the cap's daily base; otherwise the minimum wage is
                ' used.
                SD = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap for this call is the daily base × 5 × nExentos, so a base of 100 with
                ' nExentos 2 gives 1000.
                TopeEx = SD * 5 * nExentos
                Base17x(0) = mTRABAJADORx.SueldoDiario * 2 * Dias
                ' At or below the minimum wage the whole amount is exempt and slot 2 stays 0 until
                ' the cap below is reached. This test uses the minimum wage even when ExentoUMA
                ' picks the UMA for the cap.
                If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Base17x(1) = Base17x(0)
                    Base17x(3) = Base17x(0)
                Else
                    ' Above the minimum wage, half of the double pay is exempt up to TopeEx.
                    ' Example: SueldoDiario 200, Dias 1, base 100, nExentos 1, with a minimum wage
                    ' below 200. Slot 0 is 400 and half of it, 200, is within 500, so slots 1, 2
                    ' and 3 each become 200.
                    If (Base17x(0) / 2) <= TopeEx Then
                        Base17x(1) = Base17x(0) / 2
                        Base17x(2) = Base17x(0) / 2
                        Base17x(3) = Base17x(0) / 2
                    Else
                        Base17x(1) = TopeEx
                        Base17x(2) = Base17x(0) - TopeEx
                        Base17x(3) = TopeEx
                    End If
                End If
                ' Applies the cap to the running total. Continuing the example with AcumEx 400:
                ' 400 + 200 exceeds 500, so exempt becomes 100, taxable becomes 300 and the
                ' running exempt is pinned at 500. Once AcumEx already reaches TopeEx, the exempt
                ' slot clamps to 0 and the whole amount is taxable.
                If AcumEx + Base17x(3) > TopeEx Then
                    Base17x(1) = TopeEx - AcumEx
                    If Base17x(1) < 0 Then Base17x(1) = 0
                    Base17x(2) = Base17x(0) - Base17x(1)
                    Base17x(3) = TopeEx
                Else
                    ' Under the cap, the running exempt simply grows by this call's exempt amount.
                    Base17x(3) = AcumEx + Base17x(3)
                End If
            End If
            SUB_DESCANSO_ = Base17x
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same split and result layout as SUB_DESCANSO_, except that the cap's day count
    ''' comes from Dias rather than from the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim SD As Double, TopeEx As Double, Base17x As Double()
            ReDim Base17x(4)
            If Dias > 0 Then
                SD = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to whole days and overwrites nExentos: 2.5 gives 3 and 2 gives 2,
                ' so a partial day earns a full day's cap.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                TopeEx = SD * 5 * nExentos
                Base17x(0) = mTRABAJADORx.SueldoDiario * 2 * Dias
                If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Base17x(1) = Base17x(0)
                    Base17x(3) = Base17x(0)
                Else
                    If (Base17x(0) / 2) <= TopeEx Then
                        Base17x(1) = Base17x(0) / 2
                        Base17x(2) = Base17x(0) / 2
                        Base17x(3) = Base17x(0) / 2
                    Else
                        Base17x(1) = TopeEx
                        Base17x(2) = Base17x(0) - TopeEx
                        Base17x(3) = TopeEx
                    End If
                End If
                ' This is the same running-cap step as in SUB_DESCANSO_, using the day count
                ' derived from Dias.
                If AcumEx + Base17x(3) > TopeEx Then
                    Base17x(1) = TopeEx - AcumEx
                    If Base17x(1) < 0 Then Base17x(1) = 0
                    Base17x(2) = Base17x(0) - Base17x(1)
                    Base17x(3) = TopeEx
                Else
                    Base17x(3) = AcumEx + Base17x(3)
                End If
            End If
            SUB_FESTIVO_ = Base17x
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Takes Cap1 as the amount when the concept is captured; otherwise it keeps the Total already
    ''' set. The amount is then added to PGR1 and made fully taxable. Because PGR1 is incremented, a
    ''' second call in the same calculation counts the amount twice.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOSx.Item("10A").Capturado = True Then mCONCEPTOSx.Item("10A").Total = mCONCEPTOSx.Item("10A").Cap1
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("10A").Total
            mCONCEPTOSx.Item("10A").Exento = 0
            mCONCEPTOSx.Item("10A").Gravado = mCONCEPTOSx.Item("10A").Total - mCONCEPTOSx.Item("10A").Exento
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Nothing changes unless the concept is captured. The exempt part shares one cap with concepts
    ''' 10, 17 and 18, so their Exento values must already hold this worker's results when this
    ''' runs. Unlike the other concepts here, this one is not added to PGR1.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOSx.Item("10C").Capturado = True Then
                ' Cap1 hours at double the daily wage divided by 7. Example: Cap1 7 and
                ' SueldoDiario 700 give 7 × 100 × 2 = 1400.
                mCONCEPTOSx.Item("10C").Total = mCONCEPTOSx.Item("10C").Cap1 * (mTRABAJADORx.SueldoDiario / 7) * 2
                mCONCEPTOSx.Item("10C").Exento = 0
                mCONCEPTOSx.Item("10C").Gravado = 0

                ' AplicaUma "SI" selects the UMA as the base. Unlike the private helpers, the same
                ' base also decides the full-exemption test below.
                Dim TopeExento As Double = IIf(mCONCEPTOSx.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim TopeExentoHD As Double = TopeExento * 5
                If mCONCEPTOSx.Item("10C").Total <> 0 Then
                    If mTRABAJADORx.SueldoDiario <= TopeExento Then
                        mCONCEPTOSx.Item("10C").Exento = mCONCEPTOSx.Item("10C").Total
                        mCONCEPTOSx.Item("10C").Gravado = 0
                    Else
                        ' Half of the total is exempt, up to five times the base. With a base of
                        ' 100 the cap is 500, so the 1400 above yields 500 exempt and 900 taxable.
                        If mCONCEPTOSx.Item("10C").Total / 2 <= TopeExentoHD Then
                            mCONCEPTOSx.Item("10C").Exento = mCONCEPTOSx.Item("10C").Total / 2
                            mCONCEPTOSx.Item("10C").Gravado = mCONCEPTOSx.Item("10C").Total / 2
                        Else
                            mCONCEPTOSx.Item("10C").Exento = TopeExentoHD
                            mCONCEPTOSx.Item("10C").Gravado = mCONCEPTOSx.Item("10C").Total - TopeExentoHD
                        End If
                        Dim TotalExento As Double = mCONCEPTOSx.Item("10").Exento + mCONCEPTOSx.Item("17").Exento + mCONCEPTOSx.Item("18").Exento
                        ' This branch runs only when the sum already exceeds the cap, so the
                        ' difference is negative and clamps to 0, leaving the whole amount
                        ' taxable. The sum does not include this concept's own exempt amount.
                        If TotalExento > TopeExentoHD Then
                            mCONCEPTOSx.Item("10C").Exento = TopeExentoHD - TotalExento
                            If mCONCEPTOSx.Item("10C").Exento < 0 Then mCONCEPTOSx.Item("10C").Exento = 0
                            mCONCEPTOSx.Item("10C").Gravado = mCONCEPTOSx.Item("10C").Total - mCONCEPTOSx.Item("10C").Exento
                        End If
                    End If
                    ' Exempt is added into EX10 and EXEN rather than assigned, so those concepts
                    ' must be reset before the run. The fully exempt path also ends up here.
                    mCONCEPTOSx.Item("EX10").Total = mCONCEPTOSx.Item("EX10").Total + mCONCEPTOSx.Item("10C").Exento
                    mCONCEPTOSx.Item("EXEN").Total = mCONCEPTOSx.Item("EXEN").Total + mCONCEPTOSx.Item("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same flow as p_10A_HorasDobles: a captured Cap1 replaces Total, which then goes
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("12").Capturado = True Then mCONCEPTOSx.Item("12").Total = mCONCEPTOSx.Item("12").Cap1
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("12").Total
            mCONCEPTOSx.Item("12").Exento = 0
            mCONCEPTOSx.Item("12").Gravado = mCONCEPTOSx.Item("12").Total - mCONCEPTOSx.Item("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only for company keys 001 to 005; for other companies Total ends at 0 and Exento and
    ''' Gravado are untouched. A nonzero captured Cap1 is used as the amount. A captured Cap1 of 0
    ''' with Cap3 = 1, or no capture at all, triggers the automatic calculation. Any other captured
    ''' case gives 0. The result is not added to PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim base25diasx As Double
            Dim dvacac As Double = 0
            Dim DAusComp As Double = 0
            Dim dauscompensado As Boolean = False

            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TopeExento As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias As Integer = mPERIODOx.Dias
            Dim BaseComp As Double, Porcentaje As Double, Exento As Double

            ' Total is cleared first, so every path that doesn't set it, including the early
            ' exits, leaves 0.
            BaseComp = 0 'Modificar a CERO
            mCONCEPTOSx.Item("13").Total = BaseComp 'Modificar a CERO

            If mTRABAJADORx.ClaveCompania.Trim = "001" Or mTRABAJADORx.ClaveCompania.Trim = "002" Or mTRABAJADORx.ClaveCompania.Trim = "003" Or mTRABAJADORx.ClaveCompania.Trim = "004" Or mTRABAJADORx.ClaveCompania.Trim = "005" Then
                If mCONCEPTOS.Item("13").Capturado = True Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        BaseComp = mCONCEPTOS.Item("13").Total
                    ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                        dauscompensado = True
                    Else
                        BaseComp = 0
                        mCONCEPTOS.Item("13").Total = BaseComp
                    End If
                Else
                    dauscompensado = True
                End If

                If dauscompensado Then
                    'Buscar si el trabajador tiene compensacion ejecutiva y aplicarla
                    Dim odatos() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + Replace(mTRABAJADORx.Clave.Trim, "'", "''") + "'")
                    Dim CompEjecutiva As Boolean = False
                    If odatos.Length > 0 Then CompEjecutiva = IIf(Not IsDBNull(odatos(0).Item("COMP_EJECUTIVA")), odatos(0).Item("COMP_EJECUTIVA"), False)

                    If CompEjecutiva = True Then
                        ' Wrapping both the space-stripped list and the key in commas makes the
                        ' match whole-entry: list "10, 20" becomes ",10,20,", so department 10
                        ' matches but department 1 does not. A match jumps past the Exento/Gravado
                        ' assignment and leaves Total at 0.
                        If mTRABAJADORx.ClaveDepartamento.Trim <> "" AndAlso InStr("," + Replace(gPARAMS02.NoPagaFondoDepto, " ", "") + ",", "," + mTRABAJADORx.ClaveDepartamento.Trim + ",") > 0 Then GoTo Salir
                        If mTRABAJADORx.ClavePuesto.Trim <> "" AndAlso InStr("," + Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") + ",", "," + mTRABAJADORx.ClavePuesto.Trim + ",") > 0 Then GoTo Salir
                        base25diasx = mCONCEPTOSx.Item("DVIG").Total + mCONCEPTOSx.Item("DVAC").Total + mCONCEPTOSx.Item("SEPD").Total

                        dvacac = mCONCEPTOSx.Item("DVAC").Total + mCONCEPTOSx.Item("DIASC").Total + mCONCEPTOSx.Item("DPEND").Total
                        DAusComp = mCONCEPTOSx.Item("DAUS").Total
                        ' Counts the days as DVIG plus vacation days (DVAC + DIASC + DPEND) minus
                        ' DAUS, then adds DIASO and floors the result at 0. This replaces the sum
                        ' computed just above.
                        base25diasx = mCONCEPTOSx.Item("DVIG").Total + dvacac - DAusComp
                        base25diasx = base25diasx + mCONCEPTOSx.Item("DIASO").Total
                        If base25diasx <= 0 Then base25diasx = 0
                        Porcentaje = 0.13
                        'Halla Exento
                        Exento = TopeExento * 10 * 30 * Porcentaje / 30 * base25diasx
                        'Halla Base de Compensación
                        BaseComp = mTRABAJADORx.SueldoDiario * Porcentaje * base25diasx
                        ' The cap reduces to TopeExento × 1.3 × days, and the amount is 13% of
                        ' SueldoDiario × days. Example with 15 days and a base of 100: the cap is
                        ' 1950. SueldoDiario 500 gives 975, which is kept; SueldoDiario 1500 gives
                        ' 2925, which is cut to 1950.
                        If BaseComp > Exento Then BaseComp = Exento

                        ' Cap2 keeps the computed amount alongside Total.
                        mCONCEPTOSx.Item("13").Cap2 = BaseComp
                        mCONCEPTOSx.Item("13").Total = BaseComp
                    End If
                End If
                ' Whatever amount results is fully taxable; the Exento variable only limited the
                ' amount.
                mCONCEPTOSx.Item("13").Exento = 0
                mCONCEPTOSx.Item("13").Gravado = BaseComp
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
Salir:
    End Function
    ''' <summary>
    ''' Follows the same flow as p_10A_HorasDobles for concept 13A.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("13A").Capturado = True Then mCONCEPTOSx.Item("13A").Total = mCONCEPTOSx.Item("13A").Cap1
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("13A").Total
            mCONCEPTOSx.Item("13A").Exento = 0
            mCONCEPTOSx.Item("13A").Gravado = mCONCEPTOSx.Item("13A").Total - mCONCEPTOSx.Item("13A").Exento
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Unlike the similar methods, the test is Cap1 <> 0 rather than Capturado, so a
            ' captured zero leaves the prior Total in place.
            If mCONCEPTOSx.Item("14").Cap1 <> 0 Then mCONCEPTOSx.Item("14").Total = mCONCEPTOSx.Item("14").Cap1
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("14").Total
            mCONCEPTOSx.Item("14").Exento = 0
            mCONCEPTOSx.Item("14").Gravado = mCONCEPTOSx.Item("14").Total - mCONCEPTOSx.Item("14").Exento
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 shifts × twice SueldoDiario, plus Cap2 as a direct amount. Both branches give
    ''' the same product, so Total is rebuilt on every call. Example: Cap1 3, SueldoDiario 400 and
    ''' Cap2 100 give 2500. The amount goes to PGR1 and is fully taxable.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("15").Capturado = True Then
                If mCONCEPTOSx.Item("15").Cap1 <> 0 Then
                    mCONCEPTOSx.Item("15").Total = mCONCEPTOSx.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCEPTOSx.Item("15").Total = 0
                End If
            Else
                mCONCEPTOSx.Item("15").Total = mCONCEPTOSx.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            mCONCEPTOSx.Item("15").Total += mCONCEPTOSx.Item("15").Cap2
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("15").Total
            mCONCEPTOSx.Item("15").Exento = 0
            mCONCEPTOSx.Item("15").Gravado = mCONCEPTOSx.Item("15").Total - mCONCEPTOSx.Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured refunds use Cap1 days × SueldoDiario, or Cap2 as an amount when Cap1 is 0. The
    ''' result is fully exempt and is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("16").Capturado = True Then
                If mCONCEPTOSx.Item("16").Cap1 <> 0 Then
                    mCONCEPTOSx.Item("16").Total = mCONCEPTOSx.Item("16").Cap1 * mTRABAJADORx.SueldoDiario
                Else
                    mCONCEPTOSx.Item("16").Total = mCONCEPTOSx.Item("16").Cap2
                End If
            End If
            mCONCEPTOSx.Item("16").Exento = mCONCEPTOSx.Item("16").Total
            mCONCEPTOSx.Item("16").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 is added after the optional Cap1 replacement. When the concept is not captured, Cap2 is
    ''' added on top of the Total already held, since Total is not reset here; repeated calls
    ''' therefore keep growing it.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("16A").Capturado = True Then mCONCEPTOSx.Item("16A").Total = mCONCEPTOSx.Item("16A").Cap1
            mCONCEPTOSx.Item("16A").Total += mCONCEPTOSx.Item("16A").Cap2
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("16A").Total
            mCONCEPTOSx.Item("16A").Exento = 0
            mCONCEPTOSx.Item("16A").Gravado = mCONCEPTOSx.Item("16A").Total - mCONCEPTOSx.Item("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Behaves the same way as p_16A_COMPENSACION_GRATIFICACION_, including adding Cap2 onto an
    ''' uncaptured Total, for concept 16B.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("16B").Capturado = True Then mCONCEPTOSx.Item("16B").Total = mCONCEPTOSx.Item("16B").Cap1
            mCONCEPTOSx.Item("16B").Total += mCONCEPTOSx.Item("16B").Cap2
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("16B").Total
            mCONCEPTOSx.Item("16B").Exento = 0
            mCONCEPTOSx.Item("16B").Gravado = mCONCEPTOSx.Item("16B").Total - mCONCEPTOSx.Item("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Behaves the same way as p_16A_COMPENSACION_GRATIFICACION_ for concept 17B, which is fully
    ''' taxable and has no exempt cap.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("17B").Capturado = True Then mCONCEPTOSx.Item("17B").Total = mCONCEPTOSx.Item("17B").Cap1
            mCONCEPTOSx.Item("17B").Total += mCONCEPTOSx.Item("17B").Cap2
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("17B").Total
            mCONCEPTOSx.Item("17B").Exento = 0
            mCONCEPTOSx.Item("17B").Gravado = mCONCEPTOSx.Item("17B").Total - mCONCEPTOSx.Item("17B").Exento
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is always rebuilt as Cap1 days × double SueldoDiario plus Cap2. Half of Total is
    ''' exempt, capped at five times the base for fewer than two days and ten times the base
    ''' otherwise.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim TopeExento As Double = IIf(mCONCEPTOSx.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOSx.Item("17").Total = mCONCEPTOSx.Item("17").Cap1 * mTRABAJADORx.SueldoDiario * 2 + mCONCEPTOSx.Item("17").Cap2 'Dias
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("17").Total
            mCONCEPTOSx.Item("17").Exento = 0
            ' Example: Cap1 1, SueldoDiario 600, Cap2 0 and a base of 100 give a Total of 1200.
            ' Half of it, 600, exceeds 500, so 500 is exempt and 700 taxable. With Cap1 2 the cap
            ' rises to 1000, and half of 2400 is 1200, so 1000 is exempt.
            If mCONCEPTOSx.Item("17").Cap1 < 2 Then
                If mCONCEPTOSx.Item("17").Total / 2 > (TopeExento * 5) Then
                    mCONCEPTOSx.Item("17").Exento = TopeExento * 5
                Else
                    mCONCEPTOSx.Item("17").Exento = mCONCEPTOSx.Item("17").Total / 2
                End If
            Else
                If mCONCEPTOSx.Item("17").Total / 2 > (TopeExento * 10) Then
                    mCONCEPTOSx.Item("17").Exento = TopeExento * 10
                Else
                    mCONCEPTOSx.Item("17").Exento = mCONCEPTOSx.Item("17").Total / 2
                End If
            End If
            ' EX17 is assigned rather than accumulated, unlike EX10 in p_10C. p_10C reads this
            ' concept's Exento, so this method should run before it.
            mCONCEPTOSx.Item("EX17").Total = mCONCEPTOSx.Item("17").Exento
            mCONCEPTOSx.Item("17").Gravado = mCONCEPTOSx.Item("17").Total - mCONCEPTOSx.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same formula and caps as p_17_FESTIVOTRABAJADO_ to concept 18 and writes the
    ''' exempt amount to EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim TopeExento As Double = IIf(mCONCEPTOSx.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOSx.Item("18").Total = mCONCEPTOSx.Item("18").Cap1 * mTRABAJADORx.SueldoDiario * 2 + mCONCEPTOSx.Item("18").Cap2 'Dias
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("18").Total
            mCONCEPTOSx.Item("18").Exento = 0
            If mCONCEPTOSx.Item("18").Cap1 < 2 Then
                If mCONCEPTOSx.Item("18").Total / 2 > (TopeExento * 5) Then
                    mCONCEPTOSx.Item("18").Exento = TopeExento * 5
                Else
                    mCONCEPTOSx.Item("18").Exento = mCONCEPTOSx.Item("18").Total / 2
                End If
            Else
                If mCONCEPTOSx.Item("18").Total / 2 > (TopeExento * 10) Then
                    mCONCEPTOSx.Item("18").Exento = TopeExento * 10
                Else
                    mCONCEPTOSx.Item("18").Exento = mCONCEPTOSx.Item("18").Total / 2
                End If
            End If
            mCONCEPTOSx.Item("EX18").Total = mCONCEPTOSx.Item("18").Exento
            mCONCEPTOSx.Item("18").Gravado = mCONCEPTOSx.Item("18").Total - mCONCEPTOSx.Item("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 takes precedence over Cap1 as the count. Total = count × SueldoDiario × PrimaDominical,
    ''' and the exempt part is capped at the base times the count, using the UMA when Exento_UMA is
    ''' True. If only Capturado is set and both counts are 0, nothing is written. The result is not
    ''' added to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mPERIODOx As CLS_PERIODO
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim TopeEx As Double
        Try
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO
            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("19").Cap1 <> 0 Or mCONCEPTOSx.Item("19").Cap2 <> 0 Or mCONCEPTOSx.Item("19").Capturado = True Then
                If mCONCEPTOSx.Item("19").Cap2 <> 0 Then 'Halla Horas
                    mCONCEPTOSx.Item("19").Total = mCONCEPTOSx.Item("19").Cap2 * mTRABAJADORx.SueldoDiario * gPARAMS02.PrimaDominical
                    TopeEx = IIf(mCONCEPTOSx.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a count of 2, SueldoDiario 500 and PrimaDominical 0.25 give 250.
                    ' With a base of 100 the cap is 200, so 200 is exempt and 50 taxable. EX19 is
                    ' assigned so that it matches Exento.
                    If mCONCEPTOSx.Item("19").Total > (TopeEx * mCONCEPTOSx.Item("19").Cap2) Then
                        mCONCEPTOSx.Item("EX19").Total = TopeEx * mCONCEPTOSx.Item("19").Cap2
                        mCONCEPTOSx.Item("19").Exento = TopeEx * mCONCEPTOSx.Item("19").Cap2
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    Else
                        mCONCEPTOSx.Item("EX19").Total = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Exento = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    End If
                ElseIf mCONCEPTOSx.Item("19").Cap1 <> 0 Then 'Halla Dias
                    ' The key is wrapped in commas but the list is not, so an entry matches only
                    ' if the stored list has commas on both sides of it, including the first and
                    ' last entries. InStr's position serves as the condition, with nonzero meaning
                    ' true. An exclusion clears Capturado and jumps to the end without touching
                    ' Total.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADORx.TipoTrabajador.Trim + ",") Then mCONCEPTOSx.Item("19").Capturado = False : GoTo Salir
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADORx.ClaveDepartamento.Trim + ",") Then mCONCEPTOSx.Item("19").Capturado = False : GoTo Salir
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADORx.ClavePuesto.Trim + ",") Then mCONCEPTOSx.Item("19").Capturado = False : GoTo Salir
                    ' A worker whose rest day is Sunday, in either slot, gets no premium on the
                    ' Cap1 path; the Cap2 path has no such checks.
                    If mTRABAJADORx.Descanso1.Trim = "DOMINGO" Or mTRABAJADORx.Descanso2.Trim = "DOMINGO" Then mCONCEPTOSx.Item("19").Capturado = False : GoTo Salir

                    mCONCEPTOSx.Item("19").Total = mCONCEPTOSx.Item("19").Cap1 * mTRABAJADORx.SueldoDiario * gPARAMS02.PrimaDominical
                    TopeEx = IIf(mCONCEPTOSx.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOSx.Item("19").Total > (TopeEx * mCONCEPTOSx.Item("19").Cap1) Then
                        mCONCEPTOSx.Item("EX19").Total = TopeEx * mCONCEPTOSx.Item("19").Cap1
                        mCONCEPTOSx.Item("19").Exento = TopeEx * mCONCEPTOSx.Item("19").Cap1
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    Else
                        mCONCEPTOSx.Item("EX19").Total = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Exento = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
Salir:
    End Function
End Class
