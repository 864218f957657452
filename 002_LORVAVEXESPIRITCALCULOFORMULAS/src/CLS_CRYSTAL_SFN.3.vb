' Computes payroll concepts for one worker and one period by reading and rewriting entries of a
' shared concept collection keyed by code. Most public routines follow one path: take the captured
' values (Capturado, Cap1, Cap2, Cap3) of their concept, set Total, split it into Exento and
' Gravado, and often add Total to the PGR1 accumulator or the exempt part to EX10, EX17, EX18,
' EX19 or EXEN. Exemption caps come from the daily UMA or minimum wage held in gPARAMS02. Order
' matters: p_10C reads the Exento of concepts 10, 17 and 18, and p_13 reads day counts such as
' DVIG, DVAC and DAUS, so those must be filled first. Every routine catches its own exceptions and
' shows them in a message box. The public routines return Nothing, and the two private helpers
' return a five-element array instead of writing to the collection.
#Region "Imports"
Imports System.Drawing.Printing
Imports Procnasa.Connect.NOMINA_DB.MOVIMIENTOS
Imports Procnasa.Connect.NOMINA_DB.CONCEPTO
Imports Procnasa.Connect.NOMINA_DB.SALDOS
#End Region
Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO

#Region "SUBS"
    '*************************************************************************************
#Region "VACACIONES_DESCANSO_FESTIVOS"
    '__________________________________________________________________________________________________________
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Helper for worked rest days: it returns an array instead of writing to the collection,
        ' so the caller decides where the total, exempt and taxable parts go. Of the parameters,
        ' only Dias, nExentos, AcumEx and ExentoUMA and the worker's SueldoDiario feed the result.
        Dim gCLAVE_CONCEPTO As String
        Dim Monto As Double
        Dim mAcumulador As Double
        Dim Exento As Double
        Dim SalarioEx As Double
        Dim mEX2 As String
        Dim NoExento As Double
        Dim j As Integer

        Dim mCOMPANIA$
        Dim mDEPARTAMENTO$

        Dim NODS_FOUND As Boolean

        Dim SalarioMinimo As Double
        Dim mSDI As Double
        Dim tEXENTO As Double

        Dim xMoneda As String
        Dim nMoneda As String
        Dim TCambio As Double
        ' Elements 0 to 4: index 0 is the total pay, 1 the exempt amount for this call, 2 the
        ' taxable amount, and 3 the running exempt amount including AcumEx. Index 4 is not
        ' written, and every element starts at 0.
        Dim xResul(4) As Double

        Try
            Dim mTRABAJADORx = mTRABAJADOR
            Dim mPeriodox = mPERIODO

            ' When Dias is zero or negative, the array goes back with all zeros.
            If Dias > 0# Then

                'SalarioMinimo
                If ExentoUMA Then
                    SalarioMinimo = gPARAMS02.UMA_Diario
                Else
                    SalarioMinimo = gPARAMS02.SalarioMinimoDf
                End If

                ' The cap is five daily wages per exempt unit, for example a base of 100 with
                ' nExentos 2 gives a cap of 1000.
                tEXENTO = SalarioMinimo * 5 * nExentos
                ' Worked rest days are paid double, for example SueldoDiario 300 and Dias 2 give
                ' 1200.
                xResul(0) = mTRABAJADORx.SueldoDiario * 2 * Dias

                ' This test always uses the minimum wage, even when ExentoUMA chose the UMA for
                ' the cap. At or below it, the whole amount counts as exempt, and index 2 stays 0.
                If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    xResul(1) = xResul(0)
                    xResul(3) = xResul(0)
                Else
                    ' Above the minimum wage, half the pay is exempt up to the cap: 1200 gives 600
                    ' exempt and 600 taxable when the cap is 1000, and 2400 gives 1000 exempt and
                    ' 1400 taxable.
                    If xResul(0) / 2 <= tEXENTO Then
                        xResul(1) = xResul(0) / 2
                        xResul(2) = xResul(0) / 2
                        xResul(3) = xResul(0) / 2
                    Else
                        xResul(1) = tEXENTO
                        xResul(2) = xResul(0) - tEXENTO
                        xResul(3) = tEXENTO
                    End If
                End If

                ' Prior exemptions count against the same cap. With AcumEx 700 and 600 new, 1300
                ' is over 1000, so only 300 stays exempt and the running total becomes 1000. A
                ' negative remainder is clamped to 0. Index 2 is not recalculated here.
                If AcumEx + xResul(3) > tEXENTO Then
                    xResul(1) = tEXENTO - AcumEx
                    If xResul(1) < 0 Then xResul(1) = 0
                    xResul(3) = tEXENTO
                Else
                    xResul(3) = AcumEx + xResul(3)
                End If
            End If

            SUB_DESCANSO_ = xResul
        Catch ex As Exception
            ' On an exception, the return value was never assigned, so the caller gets Nothing
            ' instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_. The only difference is that the nExentos argument is replaced
    ''' by a value worked out from Dias, so callers cannot set the number of exempt units. The
    ''' existing index note below does not match the code: the total is at index 0, exempt at 1,
    ''' taxable at 2 and the running exempt at 3.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        '1=total, 2 = exento , 3 = Gravado
        Dim gCLAVE_CONCEPTO As String
        Dim Monto As Double
        Dim mAcumulador As Double
        Dim Exento As Double
        Dim SalarioEx As Double
        Dim mEX2 As String
        Dim NoExento As Double
        Dim j As Integer

        Dim mCOMPANIA$
        Dim mDEPARTAMENTO$
        Dim NODS_FOUND As Boolean

        Dim SalarioMinimo As Double
        Dim mSDI As Double
        Dim tEXENTO As Double

        Dim xMoneda As String
        Dim nMoneda As String
        Dim TCambio As Double
        Dim xResul(4) As Double

        Try
            Dim mTRABAJADORx = mTRABAJADOR
            Dim mPeriodox = mPERIODO
            If Dias > 0# Then

                'SalarioMinimo
                If ExentoUMA Then
                    SalarioMinimo = gPARAMS02.UMA_Diario
                Else
                    SalarioMinimo = gPARAMS02.SalarioMinimoDf
                End If

                ' Rounds Dias up to a whole number of exempt units: 2.5 gives 3, 2 gives 2. CDec
                ' avoids the rounding of a binary fraction before truncation.
                nExentos = IIf(Dias - System.Math.Truncate(CDec(Dias)) > 0, System.Math.Truncate(CDec(Dias)) + 1, System.Math.Truncate(CDec(Dias)))  'nExentos
                tEXENTO = SalarioMinimo * 5 * nExentos

                ' With SueldoDiario 300 and Dias 2.5, the total is 1500 and the cap is 3 × 5 × the
                ' daily base.
                xResul(0) = mTRABAJADORx.SueldoDiario * 2 * Dias

                If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    xResul(1) = xResul(0)
                    xResul(3) = xResul(0)

                Else
                    If xResul(0) / 2 <= tEXENTO Then
                        xResul(1) = xResul(0) / 2
                        xResul(2) = xResul(0) / 2
                        xResul(3) = xResul(0) / 2
                    Else
                        xResul(1) = tEXENTO
                        xResul(2) = xResul(0) - tEXENTO
                        xResul(3) = tEXENTO
                    End If
                End If

                ' This applies the same cumulative cap against AcumEx as SUB_DESCANSO_, and the
                ' result is clamped at 0.
                If AcumEx + xResul(3) > tEXENTO Then
                    xResul(1) = tEXENTO - AcumEx
                    If xResul(1) < 0 Then xResul(1) = 0
                    xResul(3) = tEXENTO
                Else
                    xResul(3) = AcumEx + xResul(3)
                End If
            End If

            SUB_FESTIVO_ = xResul
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' A captured Cap1 replaces Total. Otherwise the Total already on the concept is kept. The
    ''' whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' PGR1 is added to, not assigned, so each call adds 10A again. The routine must
                ' run only once per calculation.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed overtime pay: Cap1 hours at a seventh of the daily wage, paid double. When 10C is not
    ''' captured, nothing on the concept changes. Concepts 10, 17 and 18 must already hold their
    ''' Exento when this runs.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("10C").Capturado Then


                            ' For example, SueldoDiario 700 and Cap1 3 give 3 × 100 × 2 = 600.
                            mCONCEPTOS.Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (.SueldoDiario / 7) * 2
                            mCONCEPTOS.Item("10C").Exento = 0
                            mCONCEPTOS.Item("10C").Gravado = 0


                            ' The cap base is the UMA only when AplicaUma is exactly "SI". Any
                            ' other value uses the minimum wage.
                            Dim xUMA As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim xOperacionUma = xUMA * 5
                            ' A zero total leaves Exento and Gravado at 0 and adds nothing to EX10
                            ' or EXEN.
                            If Not mCONCEPTOS.Item("10C").Total = 0 Then

                                ' At or below the base, the whole amount is exempt, and the check
                                ' against 10, 17 and 18 is skipped.
                                If .SueldoDiario <= xUMA Then
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                    mCONCEPTOS.Item("10C").Gravado = 0
                                Else
                                    ' Half the amount is exempt up to five times the base: with a
                                    ' base of 100 (cap 500), 600 gives 300 exempt and 300 taxable,
                                    ' and 1200 gives 500 exempt and 700 taxable.
                                    If mCONCEPTOS.Item("10C").Total / 2 <= xOperacionUma Then
                                        mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                    Else
                                        mCONCEPTOS.Item("10C").Exento = xOperacionUma
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - xOperacionUma
                                    End If

                                    ' This sum does not include 10C itself and is compared with
                                    ' the cap using a strict greater-than, so an exact tie still
                                    ' allows the 10C exemption.
                                    Dim ExentoAcuMuladoEx As Double = mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento
                                    If ExentoAcuMuladoEx > xOperacionUma Then
                                        ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                        mCONCEPTOS.Item("10C").Exento = 0
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total
                                    End If
                                End If

                                ' Both exempt accumulators are added to. Unlike the other
                                ' concepts, 10C is not added to PGR1 here.
                                mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function


    '**************************************************************************************************
    ' 12 = COMPENSACION SALARIO
    '**************************************************************************************************

    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 replaces Total. Otherwise the existing Total is kept. The full amount is
        ' added to PGR1 and is all taxable.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("12").Capturado Then
                        .Item("12").Total = .Item("12").Cap1
                    End If

                    ' Because PGR1 is added to, a second call would count concept 12 twice.
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    '**************************************************************************************************
    ' 13 = COMPENSACION  EJE
    '**************************************************************************************************
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*---------------------------------------------------------------------------------
        'COMPENSACION EN EFECTIVO PARA FUNCIONARIOS
        '*---------------------------------------------------------------------------------

        Dim xCOMPANIAS As String

        Dim lDOMINGO As Integer
        Dim lBONO_ANUAL As Double
        Dim lDIAS_X_TRABAJAR As Double
        Dim lDIAS_TRABAJADOS As Double
        Dim lVIG As Integer

        Dim lFECHA_DE_INGRESO_SICOSS As Date
        Dim lFECHA_DE_BAJA_SICOSS As Date
        Dim lTIEMPO_TOTAL_LABORAL_MESES As Double
        Dim lTIEMPO_TOTAL_LABORAL_DIAS As Double
        Dim MESES_XMES As Double

        Dim lFACTOR_BONO_ANUAL As Double
        Dim Quincena_INICIO As Double

        Dim lFECHA_DE_INGRESO_COMPLEMENTO As Date

        Dim mANTIGUEDAD As Double

        Dim vacs As CLS_CONCEPTO
        Dim vacsCapturadas As CLS_CONCEPTO

        Dim SDI As Double
        Dim TopeTotal As Double
        Dim totalEnEfectivo As Double

        Dim xTotal As Double
        Dim xPorcentaje As Double
        Dim xExento As Double

        Dim LDIAS_VACACIONES_TOMADAS As Double


        Dim xUMA As Double
        Dim xOperacionUma As Double

        Dim dNumDias As Integer
        Dim conCompensacion13 As CLS_CONCEPTO
        Dim DIAS_TRABAJADOS As Double
        Dim DOMINGOS As Double
        Dim Dias_x_Trabajar As Double

        Dim DIAS_BA = 0
        Dim diasPorArea As Decimal = 0

        Dim VIG = 0 : Dim VACC = 0 : Dim AUSP = 0 : Dim DAUS = 0 : Dim SEPD = 0 : Dim SEPDV = 0 : Dim SDI1 = 0
        Dim xDiasTrabajados As Double
        Dim autorizoComp As Boolean = False
        Dim mSALMIN = 0
        Dim bonoAnualTrabajador As Double
        Dim ventasMesActual As Double = 0

        ' Compensation 13 is calculated only for company keys 001 to 005. For any other company,
        ' Total stays at the 0 set below, and Exento and Gravado are left as they were.
        Try

            With mPERIODO

                With mTRABAJADOR

                    'SalarioMinimo
                    xUMA = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    dNumDias = mPERIODO.Dias

                    ' Total is reset first, so every path that leaves early, including the
                    ' department and position exclusions, ends with 13 at 0.
                    mCONCEPTOS.Item("13").Total = 0

                    If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or .ClaveCompania.Trim = "005" Then
                        ' Captured with a nonzero Cap1 means Cap1 is the amount. Captured with a
                        ' zero Cap1 calculates only when Cap3 is 1, and otherwise gives 0. Not
                        ' captured always goes on to the calculation.
                        If mCONCEPTOS.Item("13").Capturado Then
                            If Not mCONCEPTOS.Item("13").Cap1 = 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                xTotal = mCONCEPTOS.Item("13").Total
                            Else
                                If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                    autorizoComp = True
                                Else
                                    xTotal = 0
                                    mCONCEPTOS.Item("13").Total = xTotal
                                End If
                            End If
                        Else
                            autorizoComp = True
                        End If

                        If (autorizoComp) Then

                            ' Looks up the worker's row in the extra-data table. Single quotes in
                            ' the key are doubled so the Select filter stays a valid string
                            ' literal. Only the first matching row is read.
                            Dim rowDEl() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAjaDOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim AutorizoCompEjecutiva As Boolean = False
                            If (rowDEl.Length > 0) Then
                                ' A missing row or a DBNull in COMP_EJECUTIVA counts as not
                                ' authorized. In that case xTotal stays 0 and the concept ends
                                ' fully at 0.
                                AutorizoCompEjecutiva = IIf(Not IsDBNull(rowDEl(0).Item("COMP_EJECUTIVA")), rowDEl(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            If (AutorizoCompEjecutiva) Then


                                ' The key must match a whole comma-separated entry of the parameter string;
                                ' a blank key never matches. Leaving here keeps Total at 0 and does not touch
                                ' Exento or Gravado.
                                If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    Exit Function
                                End If

                                ' The same whole-entry rule applies to the position key against
                                ' the NoPagaFondoPuesto list.
                                If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    Exit Function
                                End If

                                'Calculando el total con todos los dias
                                Dim xDatosGridCapturados As Double = 0
                                Dim xPagoDiaDescanso As Double = 0

                                'Total de dias a pagar
                                Dim totalDias As Double = 0

                                xDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total

                                'Dias que van a generar vacaciones
                                xPagoDiaDescanso = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total

                                'Daias tomados
                                xDatosGridCapturados = mCONCEPTOS.Item("DAUS").Total

                                ' Days paid = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO. For
                                ' example, 15 + 0 + 0 + 0 − 2 + 0 gives 13.
                                totalDias = mCONCEPTOS.Item("DVIG").Total + xPagoDiaDescanso - xDatosGridCapturados
                                'dias obtenidos del formulario del diaro
                                totalDias = totalDias + mCONCEPTOS.Item("DIASO").Total

                                'Los dias no puden tener numeros negativos
                                If totalDias <= 0 Then
                                    totalDias = 0
                                End If

                                ' The factor 0.13 is also written as a literal in both formulas
                                ' below, so a change must be made in those formulas as well.
                                Dim mFACTOR_BONO_ANUAL As Double = 0.13

                                ' The cap simplifies to base × 1.3 × days. With a base of 100 and
                                ' 15 days, it is 1950.
                                xOperacionUma = xUMA * 10 * 30 * 0.13 / 30 * totalDias

                                'Sueldo diario * dias pagados
                                xTotal = mTRABAJADOR.SueldoDiario * 0.13 * totalDias

                                'Si el total es mayor al tope exento solo se pone el tope
                                If xTotal > xOperacionUma Then xTotal = xOperacionUma

                                'Escribir el total exento
                                mCONCEPTOS.Item("13").Cap2 = xTotal

                                'TOTAL DE LA COMPENSACION EN EFECTIVO EN EL GRID
                                mCONCEPTOS.Item("13").Total = xTotal

                            End If
                        End If

                        ' All of compensation 13 is taxable, and it is not added to PGR1 here. On
                        ' the Cap1 path, Gravado equals Cap1.
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = xTotal
                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This follows the same pattern as concept 12: a captured Cap1 replaces Total, the full
        ' amount is taxable, and it is added to PGR1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("13A").Capturado Then
                        .Item("13A").Total = .Item("13A").Cap1
                    End If

                    .Item("PGR1").Total += .Item("13A").Total
                    .Item("13A").Exento = 0
                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Here any nonzero Cap1 replaces Total whether or not the concept is captured.
                    ' A zero Cap1 keeps the Total already present.
                    If Not .Item("14").Cap1 = 0 Then .Item("14").Total = .Item("14").Cap1


                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function


    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Double shifts are paid at twice the daily wage. For example, SueldoDiario 300, Cap1
            ' 2 and Cap2 50 give 2 × 600 + 50 = 1250.
            Dim conSueldo = mTRABAJADOR.SueldoDiario * 2

            With mCONCEPTOS

                ' Both branches give Cap1 × conSueldo, since a zero Cap1 yields 0 either way.
                If .Item("15").Capturado Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * conSueldo
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * conSueldo
                End If

                ' Cap2 is an extra fixed amount added after the day-based pay, and the result is
                ' all taxable.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                ' When captured, Cap1 is a number of days at the plain daily wage. Cap2 is a
                ' direct amount used only when Cap1 is zero. Not captured keeps the existing
                ' Total.
                If .Item("16").Capturado Then
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRAB.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                ' The refund is fully exempt and is not added to PGR1 or to any exempt
                ' accumulator.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function


    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured Cap1 sets the base amount, and Cap2 is then added to it. When not
                    ' captured, Cap2 is added on top of whatever Total already holds.
                    If .Item("16A").Capturado Then
                        .Item("16A").Total = .Item("16A").Cap1
                    End If

                    .Item("16A").Total += .Item("16A").Cap2

                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' This uses the same Cap1-plus-Cap2 rule as 16A. The sum is all taxable and
                    ' goes into PGR1.
                    If .Item("16B").Capturado Then
                        .Item("16B").Total = .Item("16B").Cap1
                    End If

                    .Item("16B").Total += .Item("16B").Cap2

                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function



    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' This uses the same Cap1-plus-Cap2 rule as 16A and 16B, with no exempt part.
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                    End If

                    .Item("17B").Total += .Item("17B").Cap2

                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim DescansoTimeSheet As Double = 0
            Dim SaldoDiasFestivo = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The exemption base is the UMA when AplicaUma is "SI", and the minimum
                        ' wage otherwise.
                        Dim SalarioMinimo As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Worked holidays are paid double, plus Cap2 as a fixed extra. This is
                        ' calculated whether or not the concept is captured.
                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + (.Item("17").Cap2)

                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0

                        ' Under two days, the exempt half is capped at five daily bases, and from
                        ' two days up at ten. For example, with a base of 100, Cap1 3 and
                        ' SueldoDiario 400, the total is 2400 and the half is 1200, which is over
                        ' 1000, so 1000 is exempt and 1400 taxable.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > SalarioMinimo * 5 Then
                                .Item("17").Exento = SalarioMinimo * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > SalarioMinimo * 10 Then
                                .Item("17").Exento = SalarioMinimo * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If

                        ' EX17 is assigned, not added to. This value is one of the three that
                        ' p_10C later sums against its cap.
                        .Item("EX17").Total = .Item("17").Exento


                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' This is the same calculation as p_17 for worked rest days, with its own
                        ' AplicaUma flag.
                        Dim SalarioMinimo As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + (.Item("18").Cap2)

                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        ' Cap1 is compared with 2 days. For example, Cap1 1, SueldoDiario 300 and
                        ' a base of 100 give a total of 600; half is 300, which is under 500, so
                        ' 300 is exempt.
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > SalarioMinimo * 5 Then
                                .Item("18").Exento = SalarioMinimo * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If .Item("18").Total / 2 > SalarioMinimo * 10 Then
                                .Item("18").Exento = SalarioMinimo * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If

                        End If

                        ' EX18 is overwritten on each call. p_10C reads the resulting Exento of
                        ' 18.
                        .Item("EX18").Total = .Item("18").Exento

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS

                    ' The Sunday premium is calculated only when some value was entered or the
                    ' concept is captured. Otherwise nothing on 19 changes.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        ' When both values are set, Cap2 takes precedence over Cap1, and it skips
                        ' the worker-type, department, position and Sunday-rest exclusions below.
                        If Not .Item("19").Cap2 = 0 Then

                            ' For example, Cap2 2, SueldoDiario 400 and a PrimaDominical factor of
                            ' 0.25 give 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                            'Valida la cantidad de exentos para este concepto
                            Dim xUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' One daily base is exempt per Sunday. With a base of 100 and 2
                            ' Sundays the cap is 200, so 200 is not greater and all of it is
                            ' exempt.
                            If .Item("19").Total > xUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = xUMA * .Item("19").Cap2
                                .Item("19").Exento = xUMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf Not .Item("19").Cap1 = 0 Then

                            'Validar las restricciones para los trabajadores
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",", CompareMethod.Binary) <> 0) Then
                                'Caso especial para tipo de trabajador esto esta puesto para que no tome ese concepto como tiempo extra
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",", CompareMethod.Binary) <> 0) Then
                                'Caso especial para departamento esto esta puesto para que no tome ese concepto como tiempo extra
                                .Item("19").Capturado = False
                                Exit Function
                            End If


                            If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",", CompareMethod.Binary) <> 0) Then
                                'Caso especial para puesto esto esta puesto para que no tome ese concepto como tiempo extra
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker whose rest day is Sunday does not get the premium on the
                            ' Cap1 path. The result is the same as for the exclusion lists above.
                            If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' This uses the same formula and exemption rule as the Cap2 path, with
                            ' Cap1 as the number of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical

                            'Valida la cantidad de exentos para este concepto
                            Dim xUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > xUMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = xUMA * .Item("19").Cap1
                                .Item("19").Exento = xUMA * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function


#End Region


End Class
