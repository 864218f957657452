' Calculates payroll concepts 21 through 32B for one worker and one period by reading captured
' inputs (Cap1, Cap2, Cap3, Capturado) from the concepts collection, writing each concept's Total,
' and splitting it into Exento and Gravado. The taxable share is added to one of the group
' accumulators PGR1, PGR2 or PGR3. The vacation-premium, Christmas-bonus and profit-sharing
' formulas also record their exempt share in EX21, EX30 or EX31, capped at GetSalarioMinimo_ times
' 15 or 30. Every method works in place on the collection passed in and adds to the accumulators
' rather than overwriting them, so running one twice in a calculation counts its amount twice, and
' formulas that read other concepts (20, 20A, DNOM) need those filled first. Exceptions are caught
' inside each method and shown in a message box, and any assignments already made stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.BaseDatos

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the vacation premium from the days captured in concepts 20 and 20A, then splits it
    ''' against the part of the 15-minimum-wage exemption still left for the year. Results go into
    ''' the 21, EX21, PGR1 and EXEN entries of mCONCEPTOS. When mCONCEPTOSANUALES is Nothing, the
    ''' premium is treated as the first one paid, so the full cap is available.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2, mCONCEPTOSANUALES2 As CLS_COLLECTION_CONCEPTOS

        'DECLARAR VARIABLES LOCALES DE LA FUNCION
        Dim mCAPTURADO As Double
        Dim mConceptoAnual As CLS_CONCEPTO
        Dim mValorConstante_1, mFaltanteEX21 As Double
        Dim Fecha_Ingreso_2 As CLS_PERIODO
        Dim TRABAJADOR_2 As CLS_TRABAJADORc

        Try

            'Inicializar Variables
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS
            TRABAJADOR_2 = mTRABAJADOR
            Fecha_Ingreso_2 = mPERIODO

            mCONCEPTOSANUALES2 = mCONCEPTOSANUALES
            ' Exemption cap for the vacation premium is fifteen times the minimum wage that
            ' GetSalarioMinimo_ gives for this worker and period, so a value of 100 gives 1500.
            mValorConstante_1 = GetSalarioMinimo_(TRABAJADOR_2, Fecha_Ingreso_2) * 15
            ' Days to pay are the sum of the first capture field of concepts 20 and 20A, so those
            ' entries must be filled before this runs.
            mCAPTURADO = mCONCEPTOS2("20").Cap1 + mCONCEPTOS2("20A").Cap1

            ' Premium is days times daily salary times percentage / 100. For example, 4 + 2 = 6
            ' days at 300 with f_pvaca 25 gives 6 × 300 × 0.25 = 450.
            mCONCEPTOS2("21").Total = mCAPTURADO * TRABAJADOR_2.SueldoDiario * (TRABAJADOR_2.f_pvaca / 100)
            ' Cap1 and Cap2 keep the days and the percentage used, so the amount can be traced
            ' from the concept itself.
            mCONCEPTOS2("21").Cap1 = mCAPTURADO
            mCONCEPTOS2("21").Cap2 = TRABAJADOR_2.f_pvaca

            'si existe EX21, quiere decir que ya tuvo ingresos en el año
            '-----------------------------------------------------------------------------------
            If Not mCONCEPTOSANUALES2 Is Nothing Then

                ' The annual EX21 entry holds, in AcumuladoAnual, the exemption already granted
                ' this year.
                mConceptoAnual = mCONCEPTOSANUALES2("EX21")

                'INICIO DE AÑO
                If Fecha_Ingreso_2.IsAnioInicio Then
                    ' At the start of the year the accumulated amount is ignored and the full cap
                    ' is available again.
                    mFaltanteEX21 = mValorConstante_1
                Else
                    ' Remaining exemption is the cap minus what was already exempted, for example
                    ' 1500 − 1200 = 300.
                    mFaltanteEX21 = mValorConstante_1 - mConceptoAnual.AcumuladoAnual
                End If

                ' If earlier payments used more than the cap, the remainder would be negative.
                ' Clamping it to zero makes the whole premium taxable below.
                If mFaltanteEX21 < 0 Then
                    mFaltanteEX21 = 0
                End If

                ' The test is strictly greater. When the remainder equals the premium the else
                ' branch runs, with the same result: everything exempt and nothing added to PGR1.
                If mFaltanteEX21 > mCONCEPTOS2("21").Total Then

                    ' The premium fits inside the remaining exemption, so all of it is exempt and
                    ' Gravado comes out as zero. A negative Total also lands here, because the
                    ' remainder is never below zero.
                    mCONCEPTOS2("EX21").Total = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Exento = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento


                Else

                    ' The premium exceeds the remainder, so only the remainder is exempt and the
                    ' excess goes to the taxable accumulator PGR1. With the numbers above, 450 −
                    ' 300 = 150 goes to PGR1 and to Gravado.
                    mCONCEPTOS2("EX21").Total = mFaltanteEX21
                    mConceptoAnual = mCONCEPTOS2("PGR1")
                    mConceptoAnual.Total = mConceptoAnual.Total + (mCONCEPTOS2("21").Total - mFaltanteEX21)
                    mCONCEPTOS2("21").Exento = mFaltanteEX21
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                End If


            Else

                'si es la primera vez que se le paga prima vacacional al trabajdor se ejecuta esto
                '----------------------------------------------------------------------------------------------------------
                If mCONCEPTOS2("21").Total > mValorConstante_1 And mCONCEPTOS2("21").Total > 0 Then

                    ' With no annual collection the full cap applies. The premium is split at the
                    ' cap only when it is positive and above it, so 2000 against 1500 leaves 1500
                    ' exempt and adds 500 to PGR1.
                    mCONCEPTOS2("EX21").Total = mValorConstante_1
                    mConceptoAnual = mCONCEPTOS2("PGR1")
                    mConceptoAnual.Total = mConceptoAnual.Total + (mCONCEPTOS2("21").Total - mValorConstante_1)
                    mCONCEPTOS2("21").Exento = mValorConstante_1
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                Else

                    ' A premium at or below the cap, or one that is zero or negative, is fully
                    ' exempt and Gravado is zero.
                    mCONCEPTOS2("EX21").Total = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Exento = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                End If


            End If

            'AGREGAR EXENTO PRIMA VACACIONAL
            '--------------------------------
            mConceptoAnual = mCONCEPTOS2("EXEN")
            ' EXEN gathers exempt amounts across concepts. EX21's Total is added after either
            ' branch, so the per-concept exemption and the overall exempt total stay in step.
            mConceptoAnual.Total = mConceptoAnual.Total + mCONCEPTOS2("EX21").Total

        Catch ex As Exception
            ' The error is only shown, not rethrown, so the caller continues with whatever entries
            ' were already updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation premium when the worker's hire anniversary falls inside the period. The
    ''' amount is f_vaca days at the daily salary times f_pvaca percent, split against the yearly
    ''' exemption by the same rules as p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2, mCONCEPTOSANUALES2 As CLS_COLLECTION_CONCEPTOS
        Dim mConceptoAnual As CLS_CONCEPTO

        Dim mANIOS As Double
        Dim mDIAS As Integer = 0

        Dim mFecha_ing As Date

        Dim mValorConstante_1, mFaltanteEX21 As Double
        Dim Fecha_Ingreso_2 As CLS_PERIODO
        Dim TRABAJADOR_2 As CLS_TRABAJADORc
        Dim mPVACA As Integer = 0

        Try

            'Inicializar Variables
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS
            TRABAJADOR_2 = mTRABAJADOR
            Fecha_Ingreso_2 = mPERIODO

            mCONCEPTOSANUALES2 = mCONCEPTOSANUALES

            ' Same 15-minimum-wage exemption cap as the proportional premium.
            mValorConstante_1 = GetSalarioMinimo_(TRABAJADOR_2, Fecha_Ingreso_2) * 15

            ' FechaIngreso falls back to FechaAlta when it is unset (Date.MinValue). IIf evaluates
            ' both arguments and returns Object, which is converted back to Date on assignment.
            mFecha_ing = IIf(TRABAJADOR_2.FechaIngreso = Date.MinValue, TRABAJADOR_2.FechaAlta, TRABAJADOR_2.FechaIngreso)
            mDIAS = TRABAJADOR_2.f_vaca
            ' Assigning to an Integer rounds f_pvaca if it holds a fraction, so 25.4 is used as
            ' 25. The proportional method instead uses f_pvaca directly.
            mPVACA = TRABAJADOR_2.f_pvaca

            ' Pays only when the hire date falls before the period start and the anniversary lies
            ' between FechaInicial and FechaFinal. The anniversary is built with DateSerial in the
            ' year of the period start, or of the period end when the period runs into a new year.
            ' A 29 February hire date rolls to 1 March in a non-leap year.
            Dim mAniversario As Date = DateSerial(Fecha_Ingreso_2.FechaInicial.Year, mFecha_ing.Month, mFecha_ing.Day)
            ' Handles a period that crosses into a new year, for example one that starts late in a
            ' year while the anniversary falls early in the next. The date built with the start
            ' year then lies before the period, so it is rebuilt with the end year.
            If mAniversario < Fecha_Ingreso_2.FechaInicial Then mAniversario = DateSerial(Fecha_Ingreso_2.FechaFinal.Year, mFecha_ing.Month, mFecha_ing.Day)
            ' The hire date must be strictly before the period start, so a worker hired within
            ' this period gets nothing. When this test fails, concept 21 and EX21 keep the values
            ' they already had.
            If mFecha_ing < Fecha_Ingreso_2.FechaInicial And Fecha_Ingreso_2.FechaInicial <= mAniversario And Fecha_Ingreso_2.FechaFinal >= mAniversario Then

                'complecta anio o no
                mANIOS = DateDiff(DateInterval.Day, mFecha_ing, Fecha_Ingreso_2.FechaInicial.AddMonths(-2)) / 365
                mANIOS = Decimal.Truncate(mANIOS)
                mANIOS = mANIOS + 1

                ' Premium is vacation days times daily salary times percent / 100, for example 12
                ' days at 300 with 25 gives 900.
                mCONCEPTOS2("21").Total = mDIAS * TRABAJADOR_2.SueldoDiario * (mPVACA / 100)
                ' Cap1 records the days; Cap2 is not written by this method.
                mCONCEPTOS2("21").Cap1 = mDIAS


                'si existe EX21, quiere decir que ya tuvo ingresos en el año
                '-----------------------------------------------------------------------------------
                If Not mCONCEPTOSANUALES2 Is Nothing Then

                    ' The split from here matches the proportional method. The remaining exemption
                    ' is the cap, or outside the year start the cap less EX21's AcumuladoAnual,
                    ' clamped at zero.
                    mConceptoAnual = mCONCEPTOSANUALES2("EX21")

                    'INICIO DE AÑO
                    If Fecha_Ingreso_2.IsAnioInicio Then
                        mFaltanteEX21 = mValorConstante_1
                    Else
                        mFaltanteEX21 = mValorConstante_1 - mConceptoAnual.AcumuladoAnual
                    End If

                    If mFaltanteEX21 < 0 Then
                        mFaltanteEX21 = 0
                    End If

                    ' The whole premium is exempt when it fits inside the remainder. Otherwise the
                    ' remainder is exempt and the excess goes to PGR1 and Gravado.
                    If mFaltanteEX21 > mCONCEPTOS2("21").Total Then

                        mCONCEPTOS2("EX21").Total = mCONCEPTOS2("21").Total
                        mCONCEPTOS2("21").Exento = mCONCEPTOS2("21").Total
                        mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento


                    Else

                        mCONCEPTOS2("EX21").Total = mFaltanteEX21
                        mConceptoAnual = mCONCEPTOS2("PGR1")
                        mConceptoAnual.Total = mConceptoAnual.Total + (mCONCEPTOS2("21").Total - mFaltanteEX21)
                        mCONCEPTOS2("21").Exento = mFaltanteEX21
                        mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                    End If


                Else

                    'si es la primera vez que se le paga prima vacacional al trabajdor se ejecuta esto
                    '----------------------------------------------------------------------------------------------------------


                    If mCONCEPTOS2("21").Total > mValorConstante_1 And mCONCEPTOS2("21").Total > 0 Then

                        ' With no annual history, the cap itself limits the exempt share.
                        mCONCEPTOS2("EX21").Total = mValorConstante_1
                        mConceptoAnual = mCONCEPTOS2("PGR1")
                        mConceptoAnual.Total = mConceptoAnual.Total + (mCONCEPTOS2("21").Total - mValorConstante_1)
                        mCONCEPTOS2("21").Exento = mValorConstante_1
                        mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                    Else

                        mCONCEPTOS2("EX21").Total = mCONCEPTOS2("21").Total
                        mCONCEPTOS2("21").Exento = mCONCEPTOS2("21").Total
                        mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                    End If

                End If

            End If

            'AGREGAR EXENTO PRIMA VACACIONAL
            '--------------------------------
            mConceptoAnual = mCONCEPTOS2("EXEN")
            ' This runs even when the anniversary is outside the period, so EXEN then gains
            ' whatever EX21 already holds.
            mConceptoAnual.Total = mConceptoAnual.Total + mCONCEPTOS2("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a vacation premium whose Total is already set in concept 21, since this method does
    ''' not compute that Total. The exempt and taxable shares follow the same cap and
    ''' annual-accumulation rules as p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2, mCONCEPTOSANUALES2 As CLS_COLLECTION_CONCEPTOS

        'DECLARAR VARIABLES LOCALES DE LA FUNCION
        Dim mConceptoAnual As CLS_CONCEPTO
        Dim mValorConstante_1, mFaltanteEX21 As Double
        Dim Fecha_Ingreso_2 As CLS_PERIODO
        Dim TRABAJADOR_2 As CLS_TRABAJADORc

        Try

            'Inicializar Variables
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS
            TRABAJADOR_2 = mTRABAJADOR
            Fecha_Ingreso_2 = mPERIODO


            mCONCEPTOSANUALES2 = mCONCEPTOSANUALES
            ' Cap of 15 minimum wages. A zero premium ends up fully exempt, with zero in EX21 and
            ' nothing added to PGR1.
            mValorConstante_1 = GetSalarioMinimo_(TRABAJADOR_2, Fecha_Ingreso_2) * 15


            'si existe EX21, quiere decir que ya tuvo ingresos en el año
            '-----------------------------------------------------------------------------------
            If Not mCONCEPTOSANUALES2 Is Nothing Then

                mConceptoAnual = mCONCEPTOSANUALES2("EX21")


                'INICIO DE AÑO
                If Fecha_Ingreso_2.IsAnioInicio Then
                    mFaltanteEX21 = mValorConstante_1
                Else
                    ' Exemption left this year is the cap minus AcumuladoAnual of the annual EX21,
                    ' clamped to zero next.
                    mFaltanteEX21 = mValorConstante_1 - mConceptoAnual.AcumuladoAnual
                End If

                If mFaltanteEX21 < 0 Then
                    mFaltanteEX21 = 0
                End If

                ' Compared against the Total that concept 21 already holds.
                If mFaltanteEX21 > mCONCEPTOS2("21").Total Then

                    mCONCEPTOS2("EX21").Total = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Exento = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento


                Else

                    mCONCEPTOS2("EX21").Total = mFaltanteEX21
                    mConceptoAnual = mCONCEPTOS2("PGR1")
                    mConceptoAnual.Total = mConceptoAnual.Total + (mCONCEPTOS2("21").Total - mFaltanteEX21)
                    mCONCEPTOS2("21").Exento = mFaltanteEX21
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                End If


            Else

                'si es la primera vez que se le paga prima vacacional al trabajdor se ejecuta esto
                '----------------------------------------------------------------------------------------------------------
                If mCONCEPTOS2("21").Total > mValorConstante_1 And mCONCEPTOS2("21").Total > 0 Then

                    ' First premium paid, so the split is at the full cap and the excess goes to
                    ' PGR1.
                    mCONCEPTOS2("EX21").Total = mValorConstante_1
                    mConceptoAnual = mCONCEPTOS2("PGR1")
                    mConceptoAnual.Total = mConceptoAnual.Total + (mCONCEPTOS2("21").Total - mValorConstante_1)
                    mCONCEPTOS2("21").Exento = mValorConstante_1
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                Else

                    mCONCEPTOS2("EX21").Total = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Exento = mCONCEPTOS2("21").Total
                    mCONCEPTOS2("21").Gravado = mCONCEPTOS2("21").Total - mCONCEPTOS2("21").Exento

                End If


            End If


            'AGREGAR EXENTO PRIMA VACACIONAL
            '--------------------------------
            mConceptoAnual = mCONCEPTOS2("EXEN")
            ' EXEN gains EX21's Total in every path that reaches here.
            mConceptoAnual.Total = mConceptoAnual.Total + mCONCEPTOS2("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the productivity award from the first non-zero capture field, checked as Cap1, then
    ''' Cap2, then Cap3. If all are zero, Total keeps its existing value. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL CONCEPTO
            '-----------------------------------------------------------
            If mCONCEPTOS2("22").Cap1 <> 0 Then
                mCONCEPTOS2("22").Total = mCONCEPTOS2("22").Cap1
            ElseIf mCONCEPTOS2("22").Cap2 <> 0 Then
                mCONCEPTOS2("22").Total = mCONCEPTOS2("22").Cap2
            ElseIf mCONCEPTOS2("22").Cap3 <> 0 Then
                mCONCEPTOS2("22").Total = mCONCEPTOS2("22").Cap3
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            ' PGR1 receives the same amount that is recorded below as Gravado, since this concept
            ' has no exempt share.
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("22").Total


            ' Fixing Exento at zero makes Gravado equal to Total.
            mCONCEPTOS2("22").Exento = 0
            mCONCEPTOS2("22").Gravado = mCONCEPTOS2("22").Total - mCONCEPTOS2("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compensation is Cap1 as a fixed amount or, when Cap1 is zero, Cap2 prorated by DNOM's Total
    ''' over 30. Cap3 is not read.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL CONCEPTO
            '--------------------------------------------------------
            If mCONCEPTOS2("23").Cap1 <> 0 Then
                mCONCEPTOS2("23").Total = mCONCEPTOS2("23").Cap1
            ElseIf mCONCEPTOS2("23").Cap2 <> 0 Then
                ' For example, Cap2 3000 with DNOM Total 15 gives 3000 / 30 × 15 = 1500. DNOM must
                ' already hold its Total for this period.
                mCONCEPTOS2("23").Total = (mCONCEPTOS2("23").Cap2 / 30) * mCONCEPTOS2("DNOM").Total
            End If

            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            ' Added in full to PGR1 and fully taxable.
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("23").Total

            mCONCEPTOS2("23").Exento = 0
            mCONCEPTOS2("23").Gravado = mCONCEPTOS2("23").Total - mCONCEPTOS2("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When concept 23A is flagged as captured, its Total is Cap1. Otherwise the existing Total is
    ''' kept and still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            If mCONCEPTOS2("23A").Capturado Then
                mCONCEPTOS2("23A").Total = mCONCEPTOS2("23A").Cap1
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("23A").Total

            mCONCEPTOS2("23A").Exento = 0
            mCONCEPTOS2("23A").Gravado = mCONCEPTOS2("23A").Total - mCONCEPTOS2("23A").Exento

        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero capture rule as concept 22 for the fixed fund. The amount is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS 'ColNOM_ACT_PER
        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL FONDO FIJO
            '-----------------------------------------------------------
            If mCONCEPTOS2("24").Cap1 <> 0 Then
                mCONCEPTOS2("24").Total = mCONCEPTOS2("24").Cap1
            ElseIf mCONCEPTOS2("24").Cap2 <> 0 Then
                mCONCEPTOS2("24").Total = mCONCEPTOS2("24").Cap2
            ElseIf mCONCEPTOS2("24").Cap3 <> 0 Then
                mCONCEPTOS2("24").Total = mCONCEPTOS2("24").Cap3
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("24").Total


            ' There is no exempt share, so Gravado equals Total.
            mCONCEPTOS2("24").Exento = 0
            mCONCEPTOS2("24").Gravado = mCONCEPTOS2("24").Total - mCONCEPTOS2("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive uses the same capture cascade, and the amount goes entirely to PGR1 and Gravado.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS

        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL CONCEPTO
            '-----------------------------------------------------------
            If mCONCEPTOS2("25").Cap1 <> 0 Then
                mCONCEPTOS2("25").Total = mCONCEPTOS2("25").Cap1
            ElseIf mCONCEPTOS2("25").Cap2 <> 0 Then
                mCONCEPTOS2("25").Total = mCONCEPTOS2("25").Cap2
            ElseIf mCONCEPTOS2("25").Cap3 <> 0 Then
                mCONCEPTOS2("25").Total = mCONCEPTOS2("25").Cap3
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("25").Total

            mCONCEPTOS2("25").Exento = 0
            mCONCEPTOS2("25").Gravado = mCONCEPTOS2("25").Total - mCONCEPTOS2("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent help is paid only in a period flagged IsMesFin. In any other period its Total is forced
    ''' to zero.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo_2 As CLS_PERIODO
        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS
            mPeriodo_2 = mPERIODO

            'GUIARDAR VALORES EN LA POSICION DEL CONCEPTO 27
            '-------------------------------------------------------
            mCONCEPTOS2("27").Total = 0

            ' Total was reset to zero just above, so a capture is not carried into periods that
            ' are not month end. In those periods zero is added to PGR1.
            If mPeriodo_2.IsMesFin Then

                ' Uses the first non-zero of Cap1, Cap2 and Cap3; if all are zero, Total stays at
                ' zero.
                If mCONCEPTOS2("27").Cap1 <> 0 Then
                    mCONCEPTOS2("27").Total = mCONCEPTOS2("27").Cap1
                ElseIf mCONCEPTOS2("27").Cap2 <> 0 Then
                    mCONCEPTOS2("27").Total = mCONCEPTOS2("27").Cap2
                ElseIf mCONCEPTOS2("27").Cap3 <> 0 Then
                    mCONCEPTOS2("27").Total = mCONCEPTOS2("27").Cap3
                End If

            End If

            mConcepto = mCONCEPTOS2("PGR1")
            ' Runs in every period, adding zero outside month end.
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("27").Total

            mCONCEPTOS2("27").Exento = 0
            mCONCEPTOS2("27").Gravado = mCONCEPTOS2("27").Total - mCONCEPTOS2("27").Exento


        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For the interest concept, the first non-zero capture field becomes Total, and all of it is
    ''' taxable through PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS

        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL CONCEPTO
            '-----------------------------------------------------------
            If mCONCEPTOS2("28").Cap1 <> 0 Then
                mCONCEPTOS2("28").Total = mCONCEPTOS2("28").Cap1
            ElseIf mCONCEPTOS2("28").Cap2 <> 0 Then
                mCONCEPTOS2("28").Total = mCONCEPTOS2("28").Cap2
            ElseIf mCONCEPTOS2("28").Cap3 <> 0 Then
                mCONCEPTOS2("28").Total = mCONCEPTOS2("28").Cap3
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("28").Total

            mCONCEPTOS2("28").Exento = 0
            mCONCEPTOS2("28").Gravado = mCONCEPTOS2("28").Total - mCONCEPTOS2("28").Exento

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other perceptions use the same cascade, are fully taxable and are added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS

        Dim Concepto29_2_ As CLS_CONCEPTO


        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL CONCEPTO
            '-----------------------------------------------------------
            If mCONCEPTOS2("29").Cap1 <> 0 Then
                mCONCEPTOS2("29").Total = mCONCEPTOS2("29").Cap1
            ElseIf mCONCEPTOS2("29").Cap2 <> 0 Then
                mCONCEPTOS2("29").Total = mCONCEPTOS2("29").Cap2
            ElseIf mCONCEPTOS2("29").Cap3 <> 0 Then
                mCONCEPTOS2("29").Total = mCONCEPTOS2("29").Cap3
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            Concepto29_2_ = mCONCEPTOS2("PGR1")
            ' Concepto29_2_ refers to the PGR1 entry, not to concept 29.
            Concepto29_2_.Total = Concepto29_2_.Total + mCONCEPTOS2("29").Total


            mCONCEPTOS2("29").Exento = 0
            mCONCEPTOS2("29").Gravado = mCONCEPTOS2("29").Total - mCONCEPTOS2("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary difference is Cap1 when Capturado, otherwise the existing Total. It is fully taxable
    ''' through PGR1.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS

        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURADO EL CONCEPTO
            '-----------------------------------------------------------
            If mCONCEPTOS2("29A").Capturado Then
                mCONCEPTOS2("29A").Total = mCONCEPTOS2("29A").Cap1
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("29A").Total


            mCONCEPTOS2("29A").Exento = 0
            mCONCEPTOS2("29A").Gravado = mCONCEPTOS2("29A").Total - mCONCEPTOS2("29A").Exento

        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Christmas bonus from captured days or a captured amount and splits it against
    ''' 30 minimum wages less the exemption already used this year. The taxable share goes to PGR2.
    ''' The method is Overridable, so a derived class may replace the formula.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'DECLARAR VARIABLES LOCALES DE LA FUNCION
        Dim mConcepto30 As CLS_CONCEPTO
        Dim mValorConstante_1a As Double
        Try

            ' When captured, Cap1 counts days multiplied by the daily salary and takes priority.
            ' Cap2 is a fixed amount used only when Cap1 is zero.
            If mCONCEPTOS("30").Capturado Then

                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else
                ' When not captured, Cap1 is still read as days, so a zero Cap1 gives a zero
                ' bonus.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario

            End If

            'OBTENER EL VALOR DE LA CONSTANTE
            '-------------------------------------
            mValorConstante_1a = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            ' Exemption left is 30 minimum wages minus EX30's AcumuladoAnual, with no year-start
            ' reset as in the p_21 methods. mANUALES is read without a Nothing check, so a missing
            ' annual collection ends in the catch block after concept 30's Total is already
            ' written.
            mValorConstante_1a = mValorConstante_1a - mANUALES("EX30").AcumuladoAnual

            ' Clamped to zero when the year's exemption is used up, so 3000 − 3500 becomes 0.
            mValorConstante_1a = (IIf(mValorConstante_1a < 0, 0, mValorConstante_1a))

            ' For example, a minimum wage of 100 gives 3000, and with 1000 already exempted 2000
            ' is left. Fifteen days at 250 is 3750, above that, so EX30 = 2000 and 1750 goes to
            ' PGR2 and Gravado.
            If mCONCEPTOS("30").Total > mValorConstante_1a Then

                mCONCEPTOS("EX30").Total = mValorConstante_1a
                mConcepto30 = mCONCEPTOS("PGR2")
                mConcepto30.Total = mConcepto30.Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mValorConstante_1a
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            Else

                ' A bonus within the remainder is fully exempt. The PGR2 addition here is always
                ' zero, since EX30 equals Total.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mConcepto30 = mCONCEPTOS("PGR2")
                mConcepto30.Total = mConcepto30.Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For the profit-sharing payment, Total comes from the first non-zero capture field when
    ''' captured. It is then split against a flat 15-minimum-wage exemption with no annual
    ''' accumulation, and the taxable share goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS 'ColNOM_ACT_PER
        Dim mValorConstante_1b As Double
        Dim TRABAJADOR_2a As CLS_TRABAJADORc
        Dim Fecha_Ingreso_2a As CLS_PERIODO
        Dim mConceptopgr3 As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            TRABAJADOR_2a = mTRABAJADOR
            Fecha_Ingreso_2a = mPERIODO
            mCONCEPTOS2 = mCONCEPTOS

            'VERIFICAR SI FUE CAPTURADA LA PTU POR PAGO
            '----------------------------------------------
            If mCONCEPTOS2("31").Capturado Then
                ' A captured concept whose capture fields are all zero pays nothing. An uncaptured
                ' one keeps its existing Total.
                If mCONCEPTOS2("31").Cap1 <> 0 Then
                    mCONCEPTOS2("31").Total = mCONCEPTOS2("31").Cap1
                ElseIf mCONCEPTOS2("31").Cap2 <> 0 Then
                    mCONCEPTOS2("31").Total = mCONCEPTOS2("31").Cap2
                ElseIf mCONCEPTOS2("31").Cap3 <> 0 Then
                    mCONCEPTOS2("31").Total = mCONCEPTOS2("31").Cap3
                Else
                    mCONCEPTOS2("31").Total = 0
                End If
            End If


            ' obtener valor de la constante
            '-------------------------------
            mValorConstante_1b = GetSalarioMinimo_(TRABAJADOR_2a, Fecha_Ingreso_2a) * 15

            ' For example, a minimum wage of 100 gives 1500. A payment of 4000 leaves 1500 in EX31
            ' and puts 2500 in PGR3 and Gravado.
            If mCONCEPTOS2("31").Total > mValorConstante_1b Then

                mCONCEPTOS2("EX31").Total = mValorConstante_1b
                mConceptopgr3 = mCONCEPTOS2("PGR3")
                mConceptopgr3.Total = mConceptopgr3.Total + (mCONCEPTOS2("31").Total - mCONCEPTOS2("EX31").Total)

                mCONCEPTOS2("31").Exento = mValorConstante_1b
                mCONCEPTOS2("31").Gravado = mCONCEPTOS2("31").Total - mCONCEPTOS2("31").Exento

            Else

                ' At or below the cap the payment is fully exempt and adds zero to PGR3.
                mCONCEPTOS2("EX31").Total = mCONCEPTOS2("31").Total
                mConceptopgr3 = mCONCEPTOS2("PGR3")
                mConceptopgr3.Total = mConceptopgr3.Total + (mCONCEPTOS2("31").Total - mCONCEPTOS2("EX31").Total)

                mCONCEPTOS2("31").Exento = mCONCEPTOS2("31").Total
                mCONCEPTOS2("31").Gravado = mCONCEPTOS2("31").Total - mCONCEPTOS2("31").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For profit-sharing compensation, when captured, Cap3 is the amount if it is non-zero;
    ''' otherwise the amount is Cap1 × Cap2, so 10 × 200 = 2000. It is fully taxable and added to
    ''' PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS

        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            'LA FORMULA SE EJECUTA CUANDO FUE CAPTURAdo

            If mCONCEPTOS2("31A").Capturado Then
                If mCONCEPTOS2("31A").Cap3 <> 0 Then
                    mCONCEPTOS2("31A").Total = mCONCEPTOS2("31A").Cap3
                Else
                    mCONCEPTOS2("31A").Total = mCONCEPTOS2("31A").Cap1 * mCONCEPTOS2("31A").Cap2
                End If
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR2
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR2")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("31A").Total


            mCONCEPTOS2("31A").Exento = 0
            mCONCEPTOS2("31A").Gravado = mCONCEPTOS2("31A").Total - mCONCEPTOS2("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same 31A entry as p_31A_COMPENSACION_PTU_, but takes Cap1 alone and adds the
    ''' amount to PGR1 instead of PGR2.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS


        Dim mConcepto As CLS_CONCEPTO


        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS


            If mCONCEPTOS2("31A").Capturado Then
                mCONCEPTOS2("31A").Total = mCONCEPTOS2("31A").Cap1
            End If


            'AGREGAR EXENTO AL CONCEPTO  PGR1
            '----------------------------------
            mConcepto = mCONCEPTOS2("PGR1")
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("31A").Total


            mCONCEPTOS2("31A").Exento = 0
            mCONCEPTOS2("31A").Gravado = mCONCEPTOS2("31A").Total - mCONCEPTOS2("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For the retirement bonus, when captured, Cap1 or else Cap2 becomes Total, or zero if both
    ''' are zero. It is fully taxable and added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Try

            'INICIALIZAR VARIABLES
            '-----------------------
            mCONCEPTOS2 = mCONCEPTOS

            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If

            mConcepto = mCONCEPTOS2("PGR2")
            ' Added even when the concept is not captured, using the Total already present.
            mConcepto.Total = mConcepto.Total + mCONCEPTOS2("32B").Total

            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function
End Class
