' Computes payroll concepts for one worker in one period. Each public method reads a keyed entry
' of the concept collection (its Capturado flag and its Cap1, Cap2 and Cap3 values), writes that
' entry's Total, Exento and Gravado in place, and in most cases adds the amount to the PGR1
' accumulator. p_01 and p_02 share the DVIG total: p_01 reads it to price salary days, and p_02
' both reads it and adds to it, so their call order changes both results. p_10 merges the overtime
' records and splits them into double hours, triple hours, holidays and rest days through private
' helpers. Each helper returns an array of total, exempt part and taxable part, and p_10 rolls the
' exempt parts into EXEN. Errors are shown in a MessageBox and are not rethrown.
Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prices concept 01 in place. When it is captured, the first nonzero of Cap1 (days) or Cap2
    ''' (amount) wins. When it is not captured, the days come from DVIG, so DVIG must already hold
    ''' the period's days before this runs.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '************************************************************************************************************
        'PAGO DE SUELDO
        '************************************************************************************************************
        Try

            ' With the captured path, Cap1 of 3 and SueldoDiario of 250 give DVIG = 3 and Total =
            ' 750. Cap2 is only read when Cap1 is zero.
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR : With mCONCEPTOS
                'SI SE CAPTURO LA FORMULA TOMA EL PRIMER NO EN 0 
                'CAPTURA 1 SON DIAS
                'CAPTURA 2 SON PESOS
                If .Item("01").Capturado = True Then
                    If .Item("01").Cap1 <> 0 Then
                        'DIAS_*_(CLS_CONCEPTO)_Corresponden
                        'DIAS_*_(CLS_CONCEPTO)_Devengados
                        .Item("DVIG").Total = .Item("01").Cap1
                        'SUELDO
                        .Item("01").Total = mTRAB.SueldoDiario * .Item("01").Cap1
                    ' A captured amount is taken as the Total directly and leaves DVIG untouched.
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        ' Captured with both values zero forces the Total to 0 instead of keeping
                        ' a previous amount.
                        .Item("01").Total = 0
                    End If
                Else
                    ' Only the first character of Modo_Operacion is compared, so any mode string
                    ' starting with "B" takes this path.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "B" Then
                        'GENERACION DE ASIMILADOS
                        'DEVENGA LA MITAD DEL TIEMPO PAGADO EN EL TRABAJADOR NORMAL
                        .Item("01").Cap1 = .Item("DVIG").Total
                        ' In this mode the amount does not depend on the days. SueldoMensual of
                        ' 12000 gives 6000 even though Cap1 still records the DVIG days.
                        .Item("01").Total = mTRAB.SueldoMensual / 2
                    Else
                        'NORMAL
                        .Item("01").Cap1 = .Item("DVIG").Total
                        ' DVIG of 6 and SueldoDiario of 300 give Cap1 = 6 and Total = 1800.
                        .Item("01").Total = mTRAB.SueldoDiario * .Item("DVIG").Total
                    End If
                End If
                'RECULCULA IMPORTES
                .Item("01").Exento = 0
                ' Exento is fixed at zero, so the whole salary is taxable. Unlike most other
                ' concepts, it is not added to PGR1 here.
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
            End With
        Catch ex As Exception
            ' The error is only displayed. The function then returns, and the concept keeps
            ' whatever values were written before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 02 and adds its days to DVIG. In the computed path it reads DVIG as left by
    ''' p_01, so calling it first would let p_01 pay the added days as salary.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'DIA DE DESCANSO
        Try
            Dim mCON As CLS_CONCEPTO : mCON = mCONCEPTOS("02")
            With mCON
                If .Capturado = True Then
                    ' A captured Cap1 is taken as days: it is added to DVIG and priced at the
                    ' daily wage. Cap2 and Cap3 are taken as direct amounts, in that order of
                    ' priority.
                    If .Cap1 <> 0 Then
                        'SI DEVENGO VACACIONES NO SE VALIDA EL SEPTIMO SI NO QUE EL MISMO SE USA COMO DVIG
                        mCONCEPTOS("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        ' Captured with all three values zero gives a Total of 0.
                        .Total = 0
                    End If
                Else
                    ' The DVIG total is read before this method adds to it, so the days are based
                    ' only on what was already there.
                    Dim mDVIG As Object = mCONCEPTOS("DVIG").Total
                    ' The factor is close to one sixth. A DVIG of 6 gives Cap1 ≈ 1.0, and with
                    ' SueldoDiario 300 the Total is ≈ 300, after which DVIG becomes ≈ 7.
                    .Cap1 = mDVIG * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("DVIG").Total += .Cap1
                End If
            End With
            ' Exento is zero, so Gravado equals Total. It is applied after both branches,
            ' including the captured one.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 02P from the days held in DPXP. When it is captured, Cap1 is taken as the
    ''' amount itself, not as days.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'PERMISO POR PATERDINAD
        Try
            With mCONCEPTOS("02P")
                If .Capturado = True Then
                    ' Only Cap1 is consulted in the captured case, and a zero Cap1 zeroes the
                    ' Total.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' The DPXP days are copied into Cap1 so the entry shows the days behind the
                    ' amount. For example, 5 days at a daily wage of 300 gives 1500.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes concept 03 from the first nonzero of Cap1, Cap2 or Cap3. It does not check Capturado,
    ''' and if all three are zero the Total keeps its previous value.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*************************************************************************************************
        'PAGO AGUINALDO
        '*************************************************************************************************
        Try
            With mCONCEPTOS
                'Se captura 
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' The Total is added to PGR1 whichever branch ran, including when it was left
                ' unchanged.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 04 only when it is captured. The count in Cap1 is multiplied by the
    ''' CuartosExtras rate in gPARAMS02, and Cap2 is added as a flat extra.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            '*************************************************************************************************
            'PAGO POR CUARTOS_EXTRAS
            '*************************************************************************************************
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    ' The Total is reset first so that repeated runs do not stack the computed
                    ' amount. With Cap1 3, a rate of 50 and Cap2 20, the Total is 170.
                    .Item("04").Total = 0
                    If .Item("04").Cap1 <> 0 Then  'NO. DE CUARTOS
                        'CALCULO QUE SE PAGAN AL 50 % DE UNA DEMASIA
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2 'CANTIDAD EXTRA
                End If

                ' When concept 04 is not captured, its existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays pending days as concept 05 and records the day count in DPEND.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'PAGO DE DIAS PENDIENTE
        Try
            ' DPEND is cleared before either branch, so a run that finds no pending days leaves it
            ' at zero.
            With mCONCEPTOS
                'CUNADO TIENE FALTAS INJUSTIFICADAS SE ASEGURA DE VACIAR EL ACUMULADO 
                .Item("DPEND").Total = 0
                ' Captured days in DPEND.Cap1 are priced at the daily wage. A zero Cap1 leaves
                ' concept 05 as it was.
                If .Item("DPEND").Capturado = True Then
                    'CAPTURA_LOS_DIAS
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    'SI NO SE PAGARON VACACIONES EN EL PERIODO ANTERIOR Y SI HUBO VACACIONES HAY DÍAS PENDINETES
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" _
                            Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Counting applies only when the previous period paid nothing, the last
                        ' movement is "A" or "R", and that movement's date lies inside the
                        ' previous period's bounds, inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                        And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts calendar days from the movement to the start of the current
                            ' period. A movement 5 days before the period starts gives 5 days, and
                            ' 5 × 300 = 1500.
                            .Item("DPEND").Total = _
                            DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to zero.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                'NO AFECTAN 
                .Item("PGR1").Total += .Item("05").Total
                ' Concept 05 is added to PGR1 before this line even if neither branch set it, so a
                ' stale Total from an earlier run would be carried in.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes concept 06 from the first nonzero of Cap1, Cap2 or Cap3, with no Capturado check. If
    ''' all three are zero, the previous Total is kept.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*************************************************************************************************
        'PAGO COMISIONES
        '*************************************************************************************************
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits overtime records into double hours (10), triple hours (11), holidays (17) and rest
    ''' days (18), and adds their taxable parts to PGR1 and their exempt parts to EX10, EX17, EX18
    ''' and finally EXEN. With no records it returns before touching any concept.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*************************************************************************************************
        'PAGO HORAS EXTRAS 
        '*************************************************************************************************
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try

            With mCONCEPTOS
                ' Totals for 10, EX10, 11 and BIMS are reset, but Cap1 and Exento of 10, 17 and
                ' 18, and the totals of 17, 18 and EX17/EX18, are only ever added to.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                'Manda la suma de las Horas Extras;Festivos y Descansos 
                Dim mM As New CLS_TIEMPoEXTRA
                ' Every record is summed into one accumulator. ClavePeriodo and Semana end up
                ' holding the values of the last record iterated.
                For Each mI As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With mI
                        With mM
                            .DescansoActuales += mI.DescansoActuales
                            .DescansoAnteriores += mI.DescansoAnteriores
                            .DescansoTotal += mI.DescansoTotal

                            .FestivoActual += mI.FestivoActual
                            .FestivoAnteriores += mI.FestivoAnteriores
                            .FestivoTotal += mI.FestivoTotal

                            .HorasExtraActuales += mI.HorasExtraActuales
                            .HorasExtraAnteriores += mI.HorasExtraAnteriores
                            .HorasExtraTotales += mI.HorasExtraTotales

                            .ClavePeriodo = mI.ClavePeriodo

                            ' Counts how often Semana changes between consecutive records,
                            ' starting from the accumulator's initial Semana, and temporarily
                            ' stores that count in Total.
                            .Total += IIf(.Semana <> mI.Semana, 1, 0)
                            .Semana = mI.Semana
                        End With
                    End With
                Next

                Dim mSumatoria_Truncadas As Double = 0
                Dim mExentos_Truncos As Integer = 18
                Dim mExentos_Truncos_Descanso As Double

                ' Any change of week doubles the exempt-limit multiplier passed to the helpers: 2
                ' instead of 1.
                mExentos_Truncos_Descanso = IIf(mM.Total > 0, 2, 1)
                ' Total is cleared so the week counter does not linger in the accumulator.
                mM.Total = 0

                Dim mHExtraDobles As Double
                Dim mExtras As Double()
                Dim nExtras As Double()
                ' The array is pre-sized so that mFestivo(1) is 0 when the truncated-week path
                ' takes the captured holiday amount and never calls SUB_FESTIVO_, since the
                ' rest-day call still reads that element.
                Dim mFestivo As Double() : ReDim mFestivo(3)
                Dim mDescanso As Double()
                Dim Normales As Double
                Dim Exentos As Double

                ' IsSemanaTrunca is read from the accumulator, which by now holds the summed
                ' values and the last record's week data. The normal path prices current hours,
                ' and the truncated path prices previous hours.
                If mM.IsSemanaTrunca = False Then 'NO ESTA TRUNCA 

                    'SI LA SEMANA TRAE FUERA DE LO NORMAL PAGO POR TOPE NORMAL ...


                    If mM.HorasExtraActuales > mExentos_Truncos Then
                        ' Hours above 18 are split. The first 18 are priced as doubles, and for
                        ' example 22 current hours leave 4 hours for the triple calculation.
                        mHExtraDobles = mExentos_Truncos
                        mExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtraDobles, 0, mExentos_Truncos_Descanso)
                        mConceptos("10").Cap1 += mHExtraDobles
                        mConceptos("10").Total += mExtras(0)
                        .Item("EX10").Total += mExtras(1)
                        .Item("PGR1").Total += mExtras(2)
                        .Item("10").Exento += mExtras(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ' A captured Cap1 on concept 11 replaces the computed remainder of triple
                        ' hours.
                        mHExtraDobles = mM.HorasExtraActuales - mExentos_Truncos
                        If mCONCEPTOS("11").Cap1 <> 0 Then mHExtraDobles = mCONCEPTOS("11").Cap1
                        nExtras = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHExtraDobles)
                        mCONCEPTOS("11").Cap1 = mHExtraDobles
                        mCONCEPTOS("11").Total += nExtras(0)
                        .Item("PGR1").Total += nExtras(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        ' Up to 18 hours are all priced as doubles. Triple hours are then paid
                        ' only if they were captured.
                        mHExtraDobles = mM.HorasExtraActuales
                        mExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtraDobles, 0, mExentos_Truncos_Descanso)
                        mConceptos("10").Cap1 += mHExtraDobles
                        mConceptos("10").Total += mExtras(0)
                        .Item("EX10").Total += mExtras(1)
                        .Item("PGR1").Total += mExtras(2)
                        .Item("10").Exento += mExtras(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        'SI SE CAPTURO  
                        'HACE EL CALCULO
                        'SI A LAS ANTERIORES SE LE HAN AGOTADO LAS 9 HORAS EXTRAS DE LA SEMANA DURANTE EL MISMO PERIODOS
                        If .Item("11").Cap1 <> 0 Then
                            ' With SueldoDiario 400 and 4 captured hours, the triple amount is 400
                            ' / 8 × 3 × 4 = 600, all of it added to PGR1.
                            mHExtraDobles = mCONCEPTOS("11").Cap1
                            nExtras = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHExtraDobles)
                            mCONCEPTOS("11").Cap1 = mHExtraDobles
                            mCONCEPTOS("11").Total += nExtras(0)
                            .Item("PGR1").Total += nExtras(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If


                    End If

                    'SI SE CAPTURO (CASO ESPECIAL)
                    '1 - DIA SIMPLE 
                    '2 - DIA DOBLE 
                    If .Item("17").Cap2 <> 0 Then

                        Dim mDiasFestivo As Double = mM.FestivoActual
                        ' The exempt part of the double hours is passed in as the previous amount.
                        ' The holiday helper sets its own exempt-limit multiplier from the number
                        ' of days.
                        mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mDiasFestivo, mExtras(1), mExentos_Truncos_Descanso)
                        ' With Cap2 captured, Total takes the captured amount, while the computed
                        ' split still feeds EX17, PGR1 and Exento.
                        .Item("17").Total = .Item("17").Cap2

                        .Item("EX17").Total += mFestivo(1)
                        .Item("PGR1").Total += mFestivo(2)
                        .Item("17").Exento += mFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Without a capture, the current holiday days are priced and added to the
                        ' Cap1 days, Total, EX17 and PGR1.
                        Dim mDiasFestivo As Double = mM.FestivoActual
                        mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mDiasFestivo, mExtras(1), mExentos_Truncos_Descanso)

                        mConceptos("17").Cap1 += mDiasFestivo
                        mConceptos("17").Total += mFestivo(0)
                        .Item("EX17").Total += mFestivo(1)
                        .Item("PGR1").Total += mFestivo(2)
                        .Item("17").Exento += mFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                    Dim mDiasDescanso As Double = mM.DescansoActuales

                    ' The rest-day helper receives the combined exempt parts of the double hours
                    ' and the holidays. Its array is written to concept 18 in the same pattern as
                    ' the holidays.
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mDiasDescanso, mExtras(1) + mFestivo(1), mExentos_Truncos_Descanso)
                    mConceptos("18").Cap1 += mDiasDescanso
                    mConceptos("18").Total += mDescanso(0)
                    .Item("EX18").Total += mDescanso(1)
                    .Item("PGR1").Total += mDescanso(2)
                    .Item("18").Exento += mDescanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                Else
                    '********************************************************
                    'semana iguales a 9 y 10
                    'Marzo 2 - 2016
                    '********************************************************
                    'ES SEMANA TRUNCA $
                    'SI LA SEMANA TRAE FUERA DE LO NORMAL PAGO POR TOPE NORMAL ...

                    If mM.HorasExtraAnteriores > mExentos_Truncos Then
                        'PRIMER PASO
                        'EN LA SEMANA TRUNCA PAGRA LAS PRIMERAS HORAS EXTRAS ACTUALES COMO DOBLES SIN EXCEDER LAS 18 HRAS DOBLES CON LA  SUMA DE LAS ANTERIORES MENOS LO QUE DIO LO DE LAS ANTERIORES...
                        mHExtraDobles = mExentos_Truncos
                        ' The first call's total, exempt and taxable parts are kept in
                        ' mSumatoria_Truncadas, Normales and Exentos. Normales is then passed to
                        ' the second call, whose result is the one posted.
                        mExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtraDobles, 0, mExentos_Truncos_Descanso)
                        mSumatoria_Truncadas = mExtras(0)
                        Normales = mExtras(1)
                        Exentos = mExtras(2)



                        ' In this branch only Cap1, Total, EX10 and PGR1 of the double hours are
                        ' updated; Exento and Gravado of concept 10 keep their earlier values.
                        mExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtraDobles, Normales, mExentos_Truncos_Descanso)
                        mConceptos("10").Cap1 += mHExtraDobles
                        mConceptos("10").Total += mExtras(0)
                        .Item("EX10").Total += mExtras(1)
                        .Item("PGR1").Total += mExtras(2)

                        'SEGUNDO PASO 
                        mHExtraDobles = mM.HorasExtraAnteriores - mExentos_Truncos
                        ' The triple hours are the previous hours above 18. Here a captured
                        ' concept 11 Cap1 does not override them.
                        nExtras = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHExtraDobles)
                        Dim nSumatoria_Truncadas As Double = nExtras(0)
                        Dim nNormales As Double = nExtras(1)
                        Dim nExentos As Double = nExtras(2)
                        mCONCEPTOS("11").Cap1 = mHExtraDobles
                        mCONCEPTOS("11").Total += nSumatoria_Truncadas
                        .Item("PGR1").Total += nExentos
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                    Else
                        'PRIMER PASO
                        'EN LA SEMANA TRUNCA PAGRA LAS PRIMERAS HORAS EXTRAS ACTUALES COMO DOBLES SIN EXCEDER LAS 18 HRAS DOBLES CON LA  SUMA DE LAS ANTERIORES MENOS LO QUE DIO LO DE LAS ANTERIORES...
                        mHExtraDobles = mM.HorasExtraAnteriores
                        ' Up to 18 previous hours are priced as doubles, and no triple hours are
                        ' computed in the truncated week.
                        mExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtraDobles, 0, mExentos_Truncos_Descanso)
                        mSumatoria_Truncadas = mExtras(0)
                        Normales = mExtras(1)
                        Exentos = mExtras(2)


                        mExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHExtraDobles, Normales, mExentos_Truncos_Descanso)
                        mConceptos("10").Cap1 += mHExtraDobles
                        mConceptos("10").Total += mExtras(0)
                        .Item("EX10").Total += mExtras(1)
                        .Item("PGR1").Total += mExtras(2)

                    End If

                    'DIAS FESTIVOS  

                    '1 - DIA SIMPLE 
                    '2 - DIA DOBLE 
                    If .Item("17").Cap2 <> 0 Then
                        ' A captured holiday amount is taken as the Total alone. Nothing is added
                        ' to EX17 or PGR1, and mFestivo stays at its zeroed size.
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        Dim mDiasFestivo As Double = mM.FestivoAnteriores
                        mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mDiasFestivo, mExtras(1), mExentos_Truncos_Descanso)
                        mSumatoria_Truncadas = mFestivo(0)
                        Normales = mFestivo(1)
                        Exentos = mFestivo(2)
                        ' The second call receives the first call's total as the previous amount.
                        ' Only the second result is posted.
                        mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mDiasFestivo, mSumatoria_Truncadas, mExentos_Truncos_Descanso)
                        mConceptos("17").Cap1 += mDiasFestivo
                        mConceptos("17").Total += mFestivo(0)
                        .Item("EX17").Total += mFestivo(1)
                        .Item("PGR1").Total += mFestivo(2)
                    End If

                    Dim mDiasDescanso As Double = mM.DescansoAnteriores
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mDiasDescanso, mExtras(1) + mFestivo(1), mExentos_Truncos_Descanso)
                    mSumatoria_Truncadas = mDescanso(0)
                    Normales = mDescanso(1)
                    Exentos = mDescanso(2)
                    ' Rest days follow the same two-call pattern, with the first call's total fed
                    ' into the second call.
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mDiasDescanso, mSumatoria_Truncadas, mExentos_Truncos_Descanso)
                    mConceptos("18").Cap1 += mDiasDescanso
                    mConceptos("18").Total += mDescanso(0)
                    .Item("EX18").Total += mDescanso(1)
                    .Item("PGR1").Total += mDescanso(2)

                End If
                ' EXEN receives the EX10, EX17 and EX18 totals as they stand after any earlier
                ' additions, not only this run's amounts.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours as SueldoDiario / 8 × 3 × Horas. Element 1 (exempt) stays zero, so the
    ''' whole amount is taxable. Zero or negative hours return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'COMPROBADO MARZO 03 2011
        Dim mMontos As Double() : ReDim mMontos(3)
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    'Factor
                    mMontos(0) = .SueldoDiario / 8 * 3 * Horas
                    ' Element 2 copies the total, and the caller adds it to PGR1.
                    mMontos(2) = mMontos(0)
                    mMontos(2) = mMontos(0)
                End If
            End With
            SUB_HORAS_EXTRAS_TRIPLES_01_ = mMontos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns total, exempt and taxable parts for double hours. The exempt limit is the minimum
    ''' wage × 5 × nExentos. On an error, the message is shown and Nothing is returned, so the
    ''' caller's array indexing fails into its own Catch.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        '********************************************************
        'PRIMERO CALCULA EN TODAS LAS HORAS COMO DOBLES 
        'LUEGO CALCULA LOS EXENTOS
        '********************************************************
        Dim mMontos As Double() : ReDim mMontos(3)
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim mSMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mExentos As Double = mSMin * 5 * nExentos
                    ' The double-rate amount is the hourly wage × 2 × Horas. For example, 400 / 8
                    ' × 2 × 4 = 400.
                    mMontos(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A daily wage at or below the minimum makes the full amount exempt, with a
                    ' taxable part of zero.
                    If .SueldoDiario <= mSMin Then
                        mMontos(1) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= mExentos Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                    Else
                        mMontos(1) = mExentos
                        mMontos(2) = mMontos(0) - mExentos
                    End If
                End If
            End With
            SUB_HORAS_EXTRAS_DOBLES_P_ = mMontos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as the double hours, but priced per whole day at SueldoDiario × 2 × Dias. For 1
    ''' day at 400 this is 800, split into 400 exempt and 400 taxable when the limit allows.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        '********************************************************
        'PRIMERO CALCULA EN TODAS LAS HORAS COMO DOBLES 
        'LUEGO CALCULA LOS EXENTOS
        '********************************************************
        Dim mMontos As Double() : ReDim mMontos(3)
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mExentos As Double = mSMin * 5 * nExentos
                    mMontos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= mSMin Then
                        mMontos(1) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= mExentos Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                    Else
                        mMontos(1) = mExentos
                        mMontos(2) = mMontos(0) - mExentos
                    End If
                End If
            End With
            SUB_DESCANSO_ = mMontos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday days are priced at SueldoDiario × 2 × Dias with the same exempt rules. The incoming
    ''' nExentos is replaced by a value derived from the number of days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        '********************************************************
        'PRIMERO CALCULA EN TODAS LAS HORAS COMO DOBLES 
        'LUEGO CALCULA LOS EXENTOS
        'FECHA:MARZO 05 2011
        '********************************************************
        Dim mMontos As Double() : ReDim mMontos(3)
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds the days up to a whole count through Decimal: 1.5 days gives 2, and 2
                    ' days stays 2.
                    nExentos = IIf(Dias - CDbl(Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    Dim mExentos As Double = mSMin * 5 * nExentos
                    mMontos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= mSMin Then
                        mMontos(1) = mMontos(0)
                    ElseIf mMontos(0) / 2 <= mExentos Then
                        mMontos(1) = mMontos(0) / 2
                        mMontos(2) = mMontos(0) / 2
                    Else
                        mMontos(1) = mExentos
                        mMontos(2) = mMontos(0) - mExentos
                    End If
                End If
            End With
            SUB_FESTIVO_ = mMontos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 12 from the first nonzero of Cap1, Cap2 or Cap3. When all three are zero, the
    ''' previous Total remains.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'ANTICIPO
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' The amount is added to PGR1 and is fully taxable, since Exento is zero.
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
End Class
