' Computes a set of payroll concepts for one worker and period. Each method reads the captured
' inputs (Cap1, Cap2, Cap3 and Capturado) from a concept collection keyed by text codes and writes
' Total, Exento and Gravado back into it. That collection is the shared state: running sums such
' as "PGR1" and "EXEN" grow in place, and exempt entries such as "EX19" and "EX21" are set beside
' their main concept. The vacation concepts "20" and "20A" fill their totals and the "DVAC" day
' entry, which the proportional vacation premium then reads, so they must run before it. Each
' method catches its own exceptions and shows them in a message box instead of raising them, and
' none assigns a return value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_IXRALIO : Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the Sunday premium "19" from one of three capture modes, tried in the order Cap3,
    ''' Cap2, Cap1. Each mode prices a day count and caps the exempt part at that many days of the
    ''' GetSalarioMinimo_ value. The excess goes to Gravado and is added to PGR1. The exclusions in
    ''' the header are tested only in the Cap1 mode, and leaving through them also skips the EXEN
    ''' update at the end.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------------------------------------'
        ' NO APLICA A TRABAJADORES CUYO TIPO, DEPARTAMENTO O PUESTO ESTEN EN LOS PARAMETROS        '
        ' GLOBALES DE NO PAGO DE PRIMA DOMINICAL, NI A LOS QUE DESCANSAN EN DOMINGO.               '
        '-----------------------------------------------------------------------------------------'
        Try
            ' Inside the inner With, .Item refers to the concept collection, not the worker;
            ' worker fields are always reached through mTRABAJADOR by name.
            With mTRABAJADOR
                Dim cons As CLS_COLLECTION_CONCEPTOS
                cons = mCONCEPTOS
                Dim DoubleSalarioM As Double
                Dim e_Periodo As CLS_PERIODO
                e_Periodo = mPERIODO
                With cons
                    ' Or evaluates all four operands. When none is set, no branch runs and only
                    ' the EXEN sum at the end executes, adding whatever EX19 already holds.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                        '----------------------------------------------''
                        ' PRIMA DOMINICAL CAPTURADA EN HORAS            ''
                        '----------------------------------------------''
                        If .Item("19").Cap3 <> 0 Then
                            ' Hours mode: Cap2 is the day count and Cap3 the factor on the daily
                            ' wage. For example, Cap2 = 2, SueldoDiario = 500 and Cap3 = 1 give
                            ' Total = 1000.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19").Cap3
                            DoubleSalarioM = GetSalarioMinimo_(mTRABAJADOR, e_Periodo)
                            ' The exempt limit is one GetSalarioMinimo_ value per day counted.
                            ' With a value of 400 and Cap2 = 2 the limit is 800, so of a Total of
                            ' 1000, EX19 and Exento get 800 and the other 200 goes to Gravado and
                            ' is added to PGR1.
                            If .Item("19").Total > DoubleSalarioM * .Item("19").Cap2 Then
                                .Item("EX19").Total = DoubleSalarioM * .Item("19").Cap2
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (DoubleSalarioM * .Item("19").Cap2))
                                .Item("19").Exento = DoubleSalarioM * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' At or under the limit the whole amount is exempt, Gravado ends
                                ' at zero and PGR1 is not touched.
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            '----------------------------------------------''
                            ' PRIMA DOMINICAL CAPTURADA EN DIAS CON MONTO   ''
                            '----------------------------------------------''
                            If .Item("19").Cap2 <> 0 Then
                                ' Same limit logic as the hours mode, but the factor comes from
                                ' gPARAMS02.PrimaDominical instead of Cap3.
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                DoubleSalarioM = GetSalarioMinimo_(mTRABAJADOR, e_Periodo)
                                If .Item("19").Total > DoubleSalarioM * .Item("19").Cap2 Then
                                    .Item("EX19").Total = DoubleSalarioM * .Item("19").Cap2
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (DoubleSalarioM * .Item("19").Cap2))
                                    .Item("19").Exento = DoubleSalarioM * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                '----------------------------------------------''
                                ' PRIMA DOMINICAL CAPTURADA EN DIAS            ''
                                ' SOBRE DIAS DEL MES CON PARAMETRO GLOBAL      ''
                                '----------------------------------------------''
                                If .Item("19").Cap1 <> 0 Then
                                    ' Si el Tipo de Trabajador esta dentro del Nodo NOTTNOPAGAPDO del Archivo de Parametros, se sale y no se calcula
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",", CompareMethod.Binary) Then Exit Function
                                    ' Si el Departamento del Trabajador esta dentro de los parametros de no pago, se sale y no se calcula
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",", CompareMethod.Binary) Then Exit Function
                                    ' Si el Puesto del Trabajador esta dentro de los parametros de no pago, se sale y no se calcula
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",", CompareMethod.Binary) Then Exit Function
                                    ' Rest days are matched as exact uppercase text after
                                    ' trimming. The three InStr checks above search for the key
                                    ' wrapped in commas, so each exclusion list needs a comma
                                    ' before its first entry and after its last for those entries
                                    ' to match. The Binary compare makes the match case-sensitive.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                                    ' For example, Cap1 = 4, SueldoDiario = 300 and PrimaDominical
                                    ' = 0.25 give 300. With a GetSalarioMinimo_ value of 200 the
                                    ' limit is 800, so all 300 is exempt.
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    DoubleSalarioM = GetSalarioMinimo_(mTRABAJADOR, e_Periodo)
                                    If .Item("19").Total > DoubleSalarioM * .Item("19").Cap1 Then
                                        .Item("EX19").Total = DoubleSalarioM * .Item("19").Cap1
                                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (DoubleSalarioM * .Item("19").Cap1))
                                        .Item("19").Exento = DoubleSalarioM * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Adds this period's exempt Sunday premium to the EXEN running sum. Every path
                    ' reaches this line except the Exit Function exclusions and exceptions.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total
                End With
            End With
        Catch ex As Exception
            ' The exception is only shown. Entries already written above keep their new values,
            ' and the caller carries on.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ' VACACIONES
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices the vacation days "20" from the first non-zero of Cap1, Cap2 and Cap3, and falls
        ' back to the accumulated DVAC total when all three are zero. The whole amount is taxable:
        ' it is added to PGR1 and Exento is forced to zero.
        Try
            With mTRABAJADOR
                Dim cons As CLS_COLLECTION_CONCEPTOS
                cons = mCONCEPTOS
                With cons
                    ' For example, Cap1 = 6 at a SueldoDiario of 400 gives 2400. Only this branch
                    ' copies the days into DVAC.Cap1.
                    If .Item("20").Cap1 <> 0 Then
                        '-------------------------------''
                        ' DIAS DEL PERIODO               ''
                        '-------------------------------''
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ' Cap2 and Cap3 are priced the same way as Cap1, but they leave DVAC.Cap1 and
                    ' "20".Cap1 unchanged.
                    ElseIf .Item("20").Cap2 <> 0 Then
                        '-------------------------------''
                        ' DIAS DEL EJERCICIO AL PERIODO ''
                        '-------------------------------''
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        '--------------------------------''
                        ' TOTAL PROVISIONADO            ''
                        '--------------------------------''
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' The fallback uses the DVAC running total only when it is positive. It
                    ' records those days in Cap1, which the proportional premium later adds up.
                    ElseIf .Item("DVAC").Total > 0 Then
                        '-------------------------------------''
                        ' TOMA LO ACUMULADO EN DIAS DE VACACIONES'
                        '-------------------------------------''
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total

                    End If
                    ' If no branch above ran, Total keeps its previous value, and that value is
                    ' still added to PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ' SE APLICA AL CONCEPTO VACACIONES QUE NO SE DISFRUTAN
    ' Y EN EL CUAL SE LLEVA UNA ACUMULADO DE LOS DIAS DE VACACIONES NO DISFRUTADOS
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices the unenjoyed vacation days "20A". A captured entry uses its Cap1 days; otherwise
        ' the DVAC accumulated total is used, with no positivity check. As with "20", the amount
        ' is fully taxable and added to PGR1.
        Try
            With mTRABAJADOR
                Dim cons As CLS_COLLECTION_CONCEPTOS
                cons = mCONCEPTOS
                With cons
                    If .Item("20A").Capturado Then
                        '-------------------------------''
                        ' DIAS DEL PERIODO               ''
                        '-------------------------------''
                        If Not .Item("20A").Cap1 = 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20A").Cap1
                        Else
                            .Item("20A").Total = 0
                            ' A capture of zero days sets both Total and DVAC.Cap1 to zero rather
                            ' than leaving their earlier values.
                            .Item("DVAC").Cap1 = .Item("20A").Cap1
                        End If

                    Else
                        '-------------------------------------''
                        ' TOMA LO ACUMULADO EN DIAS DE VACACIONES'
                        '-------------------------------------''
                        .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        ' Cap1 records the days taken from DVAC, and the proportional premium adds
                        ' them to the "20" days.
                        .Item("20A").Cap1 = .Item("DVAC").Total

                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    ' PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the vacation premium "21". A captured entry is priced here directly as fully
        ' exempt. Otherwise the work is handed to the variant chosen by
        ' gPARAMS02.TipoPrimaVacacional, and a value other than P, A or C leaves "21" untouched.
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto_21 As CLS_CONCEPTO
        Try
            mConceptos_ = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    If mConceptos_.Item("21").Capturado Then
                        '-------------------------------------''
                        ' PRIMA VACACIONAL CAPTURADA COMPLETA  ''
                        '-------------------------------------''
                        mConceptos_.Item("21").Total = mConceptos_.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ' This direct path sets Exento and EX21, but it sets neither Gravado nor
                        ' the EXEN sum and applies no exempt cap.
                        mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total

                        mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total

                    Else
                        ' The variants are called only for an uncaptured entry, so their own
                        ' Capturado branches are not reached through this call.
                        Select Case gPARAMS02.TipoPrimaVacacional
                            Case "P" 'PROPORCIONAL
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Case "A" 'ANIVERSARIO
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Case "C" ' DE ACUERDO AL VOLUMEN DE VACACIONES CAPTURADAS
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End Select

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ' TIPO DE CALCULO DE PRIMA VACACIONAL PROPORCIONAL == P
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional variant: derives the premium from the amounts already in "20" and "20A", so
        ' those methods must have run first for this worker and period. It then splits Total into
        ' exempt and taxable parts under a cap of fifteen times the GetSalarioMinimo_ value.
        ' Unlike the other two variants, it does not add EX21 to EXEN.
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mConceptosAnuales_ As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto_21exen As CLS_CONCEPTO
        Dim Dbl_Salario As Double
        Dim Dbl_ExentoAcumulado As Double
        Try

            mConceptos_ = mCONCEPTOS
            mConceptosAnuales_ = mCONCEPTOSANUALES
            ' The cap is computed once and serves both the annual branch and the single-period
            ' branch below.
            Dbl_Salario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            With mTRABAJADOR
                With mPERIODO
                    If mConceptos_.Item("21").Capturado Then
                        If mConceptos_.Item("21").Cap1 <> 0 Then
                            '-------------------------------------''
                            ' PRIMA VACACIONAL CAPTURADA COMPLETA  ''  TOTAL
                            '-------------------------------------''
                            mConceptos_.Item("21").Total = mConceptos_.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf mConceptos_.Item("21").Cap2 <> 0 Then
                            '-------------------------------------''
                            ' PRIMA VACACIONAL TOMADA DE LO ACUMULA''  TOTAL
                            ' DO LA SUMA DE LAS VAC DISF Y NO DISF '  SUMADAS
                            ' SE OCUPAN PARA REINGRESOS            '
                            '-------------------------------------''
                            mConceptos_.Item("21").Total = mConceptos_.Item("21").Cap2
                        ElseIf mConceptos_.Item("21").Cap3 <> 0 Then
                            '-------------------------------------''
                            ' PRIMA VACACIONAL TOMADA DE LO PROVISI''  TOTAL
                            ' ONADO EN EL EJERCICIO                '
                            '-------------------------------------''
                            mConceptos_.Item("21").Total = (mConceptos_.Item("20").Total + mConceptos_.Item("20A").Total) * (mConceptos_.Item("21").Cap3 / 100)
                        Else
                            ' A capture whose three fields are all zero yields a zero premium.
                            mConceptos_.Item("21").Total = 0
                        End If
                    Else
                        ' For example, a "20" Total of 2400 plus a "20A" Total of 0, with f_pvaca
                        ' = 25, gives 600, and Cap1 becomes the combined day count of both
                        ' concepts.
                        mConceptos_.Item("21").Total = (mConceptos_.Item("20").Total + mConceptos_.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        mConceptos_.Item("21").Cap1 = mConceptos_.Item("20").Cap1 + mConceptos_.Item("20A").Cap1
                    End If
                    '-------------------------------------------------------------------------------------------''
                    If mConceptosAnuales_ IsNot Nothing Then

                        ' The remaining cap is the full cap in the period that starts the year.
                        ' Otherwise it is the cap minus EX21's annual accumulation, floored at
                        ' zero.
                        mConcepto_21exen = mConceptosAnuales_.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            Dbl_ExentoAcumulado = Dbl_Salario
                        ElseIf Dbl_Salario.ToString = mConcepto_21exen.AcumuladoAnual.ToString Then
                            Dbl_ExentoAcumulado = 0
                        Else
                            Dbl_ExentoAcumulado = (Dbl_Salario - mConcepto_21exen.AcumuladoAnual)
                        End If
                        If Dbl_ExentoAcumulado < 0 Then Dbl_ExentoAcumulado = 0

                        '---------------------------------------------''
                        ' COMPARACION DEL EXENTO ACUMULADO CONTRA EL   ''
                        ' TOTAL                                        ''
                        '---------------------------------------------''
                        If Dbl_ExentoAcumulado > mConceptos_.Item("21").Total Then
                            ' For example, a cap of 3000 with 2800 already accumulated leaves 200.
                            ' A Total under 200 is fully exempt here, while a Total of 600 gets
                            ' EX21 = 200 and Gravado = 400 in the branch below.
                            mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                        Else
                            If Dbl_ExentoAcumulado > 0 Then
                                mConceptos_.Item("EX21").Total = Dbl_ExentoAcumulado
                                mConceptos_.Item("21").Exento = Dbl_ExentoAcumulado
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            Else
                                ' With nothing left of the cap, Exento and EX21 are set to 0.01
                                ' and Gravado to Total minus 0.01.
                                mConceptos_.Item("EX21").Total = 0.01
                                mConceptos_.Item("21").Exento = 0.01
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            End If

                        End If
                    Else
                        ' Without an annual collection, the cap applies to this period alone. A
                        ' zero or negative Total falls to the Else and is copied as exempt.
                        If Dbl_Salario < mConceptos_.Item("21").Total And mConceptos_.Item("21").Total > 0 Then
                            mConceptos_.Item("EX21").Total = Dbl_Salario
                            mConceptos_.Item("21").Exento = Dbl_Salario
                            mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                        Else
                            mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                        End If
                    End If
                    '-------------------------------------------------------------------------------------------''

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ' TIPO DE CALCULO DE PRIMA VACACIONAL ANIVERSARIO == A
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary variant: pays the premium only in the period whose window holds the worker's
        ' anniversary within the current exercise, using the worker's f_vaca days and f_pvaca
        ' percentage. It then applies the same exempt cap as the proportional variant. At the end
        ' it adds EX21 to EXEN whether or not anything was paid.
        Dim Diastot As Integer = 0
        Dim Diastotp As Integer = 0
        Dim Provision As Boolean
        Provision = False
        Try
            '-Asigna campos-----------------------------------------------------------------------------------''
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
            Dim mConceptosAnuales_ As CLS_COLLECTION_CONCEPTOS
            Dim mConcepto_21exen As CLS_CONCEPTO
            Dim Fecha_Ing As DateTime
            Dim Fecha_Ac As String
            Dim Fecha_Inicial_Fin As DateTime
            Dim Fecha_Final_Fin As DateTime


            Dim Dbl_FactorEje As Double
            Dim Dbl_Salario As Double
            Dim Dbl_ExentoAcumulado As Double

            With mTRABAJADOR
                With mPERIODO

                    mConceptos_ = mCONCEPTOS
                    mConceptosAnuales_ = mCONCEPTOSANUALES

                    ' The cap is fifteen times the GetSalarioMinimo_ value, as in the other
                    ' variants.
                    Dbl_Salario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                    '----------------------------------------------------------------------''
                    ' FECHA A ENCONTRAR EN EL EJERCICIO ACTUAL '
                    '----------------------------------------------------------------------''
                    Fecha_Ing = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    '---------------------------------------------------------------------''
                    ' TOMADA DE LA FECHA DE RECALCULO           '
                    '---------------------------------------------------------------------''
                    If Not mPERIODO.IsBisiesto And Fecha_Ing.Day.ToString = "29" And Fecha_Ing.Month.ToString = "2" Then
                        ' Ajusta la fecha un dia hacia atras
                        Fecha_Ing = Fecha_Ing.AddDays(-1)
                    End If
                    ' When FechaIngreso holds the zero date, FechaAlta was used instead. The
                    ' anniversary is built as day/month/year text and later read with that same
                    ' explicit pattern, so it holds under any current culture. A
                    ' February 29 start in a non-leap exercise was moved back one day first, so
                    ' the text is always a real date.
                    Fecha_Ac = Fecha_Ing.Day.ToString & "/" & Fecha_Ing.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                    '---------------------------------------------------------------------''

                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        ' PA: the window is the period itself, and any period may pay.
                        Fecha_Inicial_Fin = mPERIODO.FechaInicial
                        Fecha_Final_Fin = mPERIODO.FechaFinal
                        Provision = True
                    ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        ' The month bounds are built from their parts. Dias_Mes must be a
                        ' real last day for MesAcumula, otherwise New Date throws and the message box
                        ' below is shown.
                        Fecha_Inicial_Fin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                        ' IM and FM: the window is the whole MesAcumula month, but only the first
                        ' period of the month (IM) or the last (FM) may pay. Any other frequency
                        ' leaves Provision False, so nothing is paid.
                        Fecha_Final_Fin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Provision = True
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Provision = True
                    End If

                    ' f_vaca supplies the days and f_pvaca the percentage used below.
                    Diastot = mTRABAJADOR.f_vaca
                    Diastotp = mTRABAJADOR.f_pvaca


                    ' The February 29 adjustment above also moved Fecha_Ing itself one day
                    ' earlier, and the hire-date test below uses that moved value.
                    Dim dAniversario As Date = Date.ParseExact(Fecha_Ac, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    ' For example, a hire on 15/3/2015 in exercise 2024 with a PA period of
                    ' 11/3/2024 to 24/3/2024 puts the anniversary 15/3/2024 inside the window, so
                    ' it pays. A worker hired in the exercise year has an anniversary equal to the
                    ' hire date, and hire < start <= hire cannot hold, so nothing is paid.
                    If Provision And Fecha_Ing < Fecha_Inicial_Fin And Fecha_Inicial_Fin <= dAniversario And Fecha_Final_Fin >= dAniversario Then
                        Dbl_FactorEje = System.Convert.ToDouble(Math.Truncate(CDec(DateDiff(DateInterval.Day, Fecha_Ing, .FechaInicial.AddMonths(-2)) / 365)))
                        Dbl_FactorEje = Dbl_FactorEje + 1

                        ' For example, 12 days at 400 with 25 percent gives 12 * 400 * 0.25 =
                        ' 1200, and Cap1 keeps the 12 days.
                        mConceptos_.Item("21").Total = Diastot * mTRABAJADOR.SueldoDiario * (Diastotp / 100)
                        mConceptos_.Item("21").Cap1 = Diastot
                        If mConceptosAnuales_ IsNot Nothing Then

                            mConcepto_21exen = mConceptosAnuales_.Item("EX21")
                            ' The remaining cap follows the same rule as the proportional variant,
                            ' including the shortcut when the trimmed texts are equal.
                            If mPERIODO.IsAnioInicio Then
                                Dbl_ExentoAcumulado = Dbl_Salario
                            ElseIf Dbl_Salario.ToString.Trim = mConcepto_21exen.AcumuladoAnual.ToString.Trim Then
                                Dbl_ExentoAcumulado = 0
                            Else
                                Dbl_ExentoAcumulado = (Dbl_Salario - mConcepto_21exen.AcumuladoAnual)
                            End If
                            '---------------------------------------------''
                            ' Resta el excedente anterior                 ''
                            '---------------------------------------------''
                            If Dbl_ExentoAcumulado < 0 Then Dbl_ExentoAcumulado = 0
                            '---------------------------------------------''
                            ' COMPARACION DEL EXENTO ACUMULADO CONTRA EL   ''
                            ' TOTAL                                        ''
                            '---------------------------------------------''
                            If Dbl_ExentoAcumulado > mConceptos_.Item("21").Total Then
                                mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total
                                mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            Else
                                If Dbl_ExentoAcumulado > 0 Then
                                    mConceptos_.Item("EX21").Total = Dbl_ExentoAcumulado
                                    mConceptos_.Item("21").Exento = Dbl_ExentoAcumulado
                                    mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                                ElseIf Dbl_ExentoAcumulado = 0 Then
                                    ' Negatives were floored above, so this ElseIf always matches
                                    ' when the two earlier tests fail. It gives the same 0.01
                                    ' marker as the proportional variant.
                                    mConceptos_.Item("EX21").Total = 0.01
                                    mConceptos_.Item("21").Exento = 0.01
                                    mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                                End If
                            End If

                        Else
                            ' Without annual data, the cap is weighed against this period's Total
                            ' alone.
                            If Dbl_Salario < mConceptos_.Item("21").Total And mConceptos_.Item("21").Total > 0 Then
                                mConceptos_.Item("EX21").Total = Dbl_Salario
                                mConceptos_.Item("21").Exento = Dbl_Salario
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            Else
                                mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total
                                mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            End If
                        End If
                    End If
                    ' The EXEN entry is reached through the same variable. When no anniversary
                    ' fell in the window, this adds whatever EX21 already held.
                    mConcepto_21exen = mConceptos_.Item("EXEN")
                    mConcepto_21exen.Total = mConcepto_21exen.Total + mConceptos_.Item("EX21").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ' TIPO DE CALCULO DE PRIMA VACACIONAL CAPTURADA == C
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Captured variant: prices a capture as Cap1 days times the daily wage times the Cap2
        ' percent when both are non-zero, or else as the Cap3 amount; otherwise Total stays as it
        ' was. The exempt split and the EXEN update follow the anniversary variant with two
        ' differences: the remaining cap has no text-equality shortcut, and the single-period
        ' branch also sends the excess to PGR1.
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mConceptosAnuales_ As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto_21exen As CLS_CONCEPTO
        Dim Dbl_Salario As Double
        Dim Dbl_ExentoAcumulado As Double
        Try
            mConceptos_ = mCONCEPTOS
            mConceptosAnuales_ = mCONCEPTOSANUALES
            Dbl_Salario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            With mTRABAJADOR
                With mPERIODO
                    '------------------------------------------------------------------'
                    If mConceptos_.Item("21").Capturado Then
                        ' For example, Cap1 = 10, SueldoDiario = 300 and Cap2 = 25 give 750. A
                        ' non-zero Cap1 with a zero Cap2 falls through to the Cap3 test.
                        If Not (mConceptos_.Item("21").Cap1 = 0 OrElse mConceptos_.Item("21").Cap2 = 0) Then

                            mConceptos_.Item("21").Total = mConceptos_.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mConceptos_.Item("21").Cap2 / 100)

                        ElseIf Not mConceptos_.Item("21").Cap3 = 0 Then
                            mConceptos_.Item("21").Total = mConceptos_.Item("21").Cap3
                        End If
                    End If

                    If mConceptosAnuales_ IsNot Nothing Then

                        mConcepto_21exen = mConceptosAnuales_.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            Dbl_ExentoAcumulado = Dbl_Salario
                        Else
                            Dbl_ExentoAcumulado = (Dbl_Salario - mConcepto_21exen.AcumuladoAnual)
                        End If
                        '---------------------------------------------''
                        ' Resta el excedente anterior                 ''
                        '---------------------------------------------''
                        If Dbl_ExentoAcumulado < 0 Then Dbl_ExentoAcumulado = 0
                        '---------------------------------------------''
                        ' COMPARACION DEL EXENTO ACUMULADO CONTRA EL   ''
                        ' TOTAL                                        ''
                        '---------------------------------------------''
                        If Dbl_ExentoAcumulado > mConceptos_.Item("21").Total Then
                            mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                        Else
                            If Dbl_ExentoAcumulado > 0 Then
                                mConceptos_.Item("EX21").Total = Dbl_ExentoAcumulado
                                mConceptos_.Item("21").Exento = Dbl_ExentoAcumulado
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            Else
                                mConceptos_.Item("EX21").Total = 0.01
                                mConceptos_.Item("21").Exento = 0.01
                                mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                            End If

                        End If
                    Else
                        ' For example, a cap of 3000 and a Total of 3500 give EX21 = 3000 and
                        ' Gravado = 500, and PGR1 grows by 500.
                        If Dbl_Salario < mConceptos_.Item("21").Total And mConceptos_.Item("21").Total > 0 Then
                            mConceptos_.Item("EX21").Total = Dbl_Salario
                            mConceptos_("PGR1").Total = mConceptos_("PGR1").Total + (mConceptos_("21").Total - Dbl_Salario)
                            mConceptos_.Item("21").Exento = Dbl_Salario
                            mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                        Else
                            mConceptos_.Item("EX21").Total = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Exento = mConceptos_.Item("21").Total
                            mConceptos_.Item("21").Gravado = mConceptos_.Item("21").Total - mConceptos_.Item("21").Exento
                        End If
                    End If
                    ' EXEN grows by EX21 on every path that reaches here, whether the entry was
                    ' captured or not.
                    mConcepto_21exen = mConceptos_.Item("EXEN")
                    mConcepto_21exen.Total = mConcepto_21exen.Total + mConceptos_.Item("EX21").Total
                    '--------------------------------------------------------------------'
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ' PRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Productivity "22" takes the first non-zero of Cap1, Cap2 and Cap3 as an amount; for
        ' example, Cap1 = 0 and Cap2 = 150 give 150. With all three zero, Total keeps its previous
        ' value, which is still added to PGR1. The amount is fully taxable.
        Try
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
            mConceptos_ = mCONCEPTOS
            If Not mConceptos_.Item("22").Cap1 = 0 Then
                mConceptos_.Item("22").Total = mConceptos_.Item("22").Cap1
            ElseIf Not mConceptos_.Item("22").Cap2 = 0 Then
                mConceptos_.Item("22").Total = mConceptos_.Item("22").Cap2
            ElseIf Not mConceptos_.Item("22").Cap3 = 0 Then
                mConceptos_.Item("22").Total = mConceptos_.Item("22").Cap3
            End If
            mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Total + mConceptos_.Item("22").Total
            mConceptos_.Item("22").Exento = 0
            mConceptos_.Item("22").Gravado = mConceptos_.Item("22").Total - mConceptos_.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ' COMPENSACION FIJA
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fixed compensation "23": Total is reset first. So an uncaptured entry contributes zero
        ' to PGR1 unless this is the month's last period and the trimmed CategoriaFactor is "S".
        Try
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
            mConceptos_ = mCONCEPTOS
            mConceptos_.Item("23").Total = 0
            If mConceptos_.Item("23").Capturado Then
                ' A captured entry uses Cap1 even when it is zero.
                mConceptos_.Item("23").Total = mConceptos_.Item("23").Cap1
            Else
                If mPERIODO.IsMesFin Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' The month-end amount comes from the global parameter
                        ' gPARAMS02.SeguroVidaSindicato.
                        mConceptos_.Item("23").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End If
            mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Total + mConceptos_.Item("23").Total
            mConceptos_.Item("23").Exento = 0
            mConceptos_.Item("23").Gravado = mConceptos_.Item("23").Total - mConceptos_.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ' FONDO FIJO
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same selection as "22": the first non-zero capture field becomes Total, which is fully
        ' taxable and added to PGR1. With all three zero, the previous Total is reused.
        Try
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
            mConceptos_ = mCONCEPTOS
            If Not mConceptos_.Item("24").Cap1 = 0 Then
                mConceptos_.Item("24").Total = mConceptos_.Item("24").Cap1
            ElseIf Not mConceptos_.Item("24").Cap2 = 0 Then
                mConceptos_.Item("24").Total = mConceptos_.Item("24").Cap2
            ElseIf Not mConceptos_.Item("24").Cap3 = 0 Then
                mConceptos_.Item("24").Total = mConceptos_.Item("24").Cap3
            End If
            mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Total + mConceptos_.Item("24").Total
            mConceptos_.Item("24").Exento = 0
            mConceptos_.Item("24").Gravado = mConceptos_.Item("24").Total - mConceptos_.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ' INCENTIVO
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as "22" and "24": the first non-zero of Cap1, Cap2 and Cap3 becomes Total,
        ' Exento stays zero and the whole amount is added to PGR1.
        Try
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
            mConceptos_ = mCONCEPTOS
            If Not mConceptos_.Item("25").Cap1 = 0 Then
                mConceptos_.Item("25").Total = mConceptos_.Item("25").Cap1
            ElseIf Not mConceptos_.Item("25").Cap2 = 0 Then
                mConceptos_.Item("25").Total = mConceptos_.Item("25").Cap2
            ElseIf Not mConceptos_.Item("25").Cap3 = 0 Then
                mConceptos_.Item("25").Total = mConceptos_.Item("25").Cap3
            End If
            mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Total + mConceptos_.Item("25").Total
            mConceptos_.Item("25").Exento = 0
            mConceptos_.Item("25").Gravado = mConceptos_.Item("25").Total - mConceptos_.Item("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

End Class
