Imports System.Math
Imports System.Convert
Imports System.Windows.Forms
Imports Lorvavex
Imports Lorvavex.Formulas

Imports Minetra.Reportes
Imports Minetra.Reglas.Tablas
Imports Lorvavex.TiposdeNomina

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.MOD_SESSION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.MOD_TABLAS
Imports Minetra.Tablas

Partial Public Class CLS_FENDAZO : Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "GRATIFICACIONES"

    ''' <summary>
    ''' The result is written into the concept collection passed in. The function itself returns
    ''' nothing.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. If all three
                ' are 0, Total keeps the value it had on entry.
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                ' PGR1 receives the full Total, which equals Gravado only while Exento stays
                ' 0.
                .Item("PGR1").Total += .Item("13").Total 'COLECCION CONCEPTOS PARA TOTAL DE GRAVADO (PGR1)


                'CALCULA EL EXENTO Y GRAVADO
                .Item("13").Exento = 0 'aqui va la formula para sacar el exento( o SI ES TODO GRAVADO SE QUEDA EN 0)
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller goes on with whatever values
            ' were set before the failure.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                ' Same precedence as concept 13.
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total 'COLECCION CONCEPTOS PARA TOTAL DE GRAVADO (PGR1)


                'CALCULA EL EXENTO Y GRAVADO
                .Item("13A").Exento = 0 'aqui va la formula para sacar el exento( o SI ES TODO GRAVADO SE QUEDA EN 0)
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "RETROACTIVOS"
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            Dim RET11 As Double = 0
            Dim RET19 As Double = 0
            With cCONCEPTOS
                ' Cap1 is all taxable and Cap2 is all exempt. Example: Cap1 500 and Cap2 200
                ' give a Total of 700, with 500 added to PGR1 and 200 to EXEN.
                If .Item("14").Cap1 <> 0 Then RET11 = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then RET19 = .Item("14").Cap2
                .Item("14").Total = RET11 + RET19
                .Item("PGR1").Total += RET11 'COLECCION CONCEPTOS PARA TOTAL DE GRAVADO (PGR1)
                .Item("EXEN").Total += RET19 'COLECCION CONCEPTOS PARA EXENTOS (EXEN)
                .Item("14").Exento = RET19
                .Item("14").Gravado = RET11
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TURNOS DOBLES"
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        ' Days times twice the daily wage. Example: 3 × (400 × 2) = 2400.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total 'COLECCION CONCEPTOS PARA TOTAL DE GRAVADO (PGR1)

                'CALCULA EL EXENTO Y GRAVADO
                .Item("15").Exento = 0 'aqui va la formula para sacar el exento( o SI ES TODO GRAVADO SE QUEDA EN 0)
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "COMPENCACIONES"
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                ' Same precedence as concept 13.
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total 'COLECCION CONCEPTOS PARA TOTAL DE GRAVADO (PGR1)

                'CALCULA EL EXENTO Y GRAVADO
                .Item("16").Exento = 0 'aqui va la formula para sacar el exento( o SI ES TODO GRAVADO SE QUEDA EN 0)
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PRIMA DOMINICAL"

    ' función que procesa la prima dominical que corresponde al trabajador
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' se verifica si han sido capturados conceptos relativos a pago de prima dominical
            If cCONCEPTOS("19").Cap1 <> 0 Or cCONCEPTOS("19").Cap2 <> 0 Or cCONCEPTOS("19").Capturado Then

                ' solo si han sido capturados conceptos por prima dominical, se ejecuta 
                ' el siguiente bloque de instrucciones
                Dim BASE As Double
                With cCONCEPTOS
                    ' Preguntamos si se capturó el concepto del bono a pagar, de no ser capturados se toman de las parametrizaciones los factores a 
                    ' aplicar para cada trabajador

                    ' Conceptos capturados 19 - PRIMA DOMINICAL -- Capturado es el campo dias y Cap1 es el campo Faltas del concepto capturado
                    If .Item("19").Cap2 <> 0 Then
                        ' conceptos no capturados 19 - PRIMA DOMINICAL - faltas
                        .Item("19").Total = .Item("19").Cap2 * cTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical      ' Se saca el pago de prima dominical multiplicando
                        ' los días a pagarse por el factor correspondiente al trabajador
                        BASE = GetSalarioMinimo_(cTRABAJADOR, cPERIODO)             ' se obtiene el salario mínimo que corresponde al trabajador
                        ' The exempt cap is the minimum wage times the same days. Example: 2
                        ' days, wage 500 and factor 0.25 give 250. A minimum wage of 200 gives
                        ' a cap of 400, so all 250 is exempt.
                        If .Item("19").Total > BASE * .Item("19").Cap2 Then         ' se procede a poner la parte exenta
                            .Item("EX19").Total = BASE * .Item("19").Cap2
                            .Item("19").Exento = BASE * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else                                                        ' se coloca como totalmente exento
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = 0
                        End If
                    ' Only in this branch the worker is skipped when his type, department or
                    ' position is listed. Each list must be written with a leading and a
                    ' trailing comma so that ",X," matches one whole entry. A nonzero InStr
                    ' position counts as True. Leaving exits with concept 19 left as it was.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' conceptos capturados pero no el de faltas
                        ' se debe revisar que el tipo de trabajador, departamento o puesto del trabajador se puedan o no aplicar prima dominical
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & Trim(cTRABAJADOR.TipoTrabajador) & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & Trim(cTRABAJADOR.ClaveDepartamento) & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & Trim(cTRABAJADOR.ClavePuesto) & ",") Then Exit Function

                        ' Conceptos no capturados que serán tomados de los parámetros de la Nómina
                        ' Conceptos 19 - PRIMA DOMINICAL - total de periodo
                        .Item("19").Total = .Item("19").Cap1 * cTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical      ' Se saca el pago de prima dominical multiplicando
                        ' los días a pagarse por el factor correspondiente al trabajador
                        BASE = GetSalarioMinimo_(cTRABAJADOR, cPERIODO)             ' se obtiene el salario mínimo que corresponde al trabajador
                        If .Item("19").Total > BASE * .Item("19").Cap1 Then         ' se procede a poner la parte exenta
                            .Item("EX19").Total = BASE * .Item("19").Cap1
                            .Item("19").Exento = BASE * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else    ' se coloca como totalmente exento
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = 0
                        End If
                    End If
                End With
            End If
        Catch exc As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & exc.Message)
        End Try
    End Function

#End Region

#Region "VACACIONES"

    ' REGLA PARA LA PROGRAMACION DE VACACIONES DEL TRABAJADOR
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                ' Only Cap1 sets DVAC. Cap2 and Cap3 price the days without recording them in
                ' DVAC. With nothing captured, a DVAC already set by other rules is priced
                ' instead.
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * cTRABAJADOR.SueldoDiario
                    .Item("DVAC").Total = .Item("20").Cap1

                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                Else
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = cTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If

                End If
                ' The category is compared exactly, case included, after trimming.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    If cCONCEPTOS("DVAC").Total > 0 Then

                        ' One extra day of concept 02 is added for every 6 vacation days.
                        ' Example: DVAC 12 adds 2. With Cap1 at 0 beforehand and a daily wage
                        ' of 300, the Total of 02 grows by 600 and SEPD by 2.
                        .Item("02").Cap1 += (.Item("DVAC").Total / 6)

                        .Item("02").Total += cTRABAJADOR.SueldoDiario * .Item("02").Cap1

                        .Item("SEPD").Total += cCONCEPTOS("02").Cap1

                    End If
                End If

                .Item("PGR1").Total += .Item("20").Total

                'CALCULA EL EXENTO Y GRAVADO
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ' CALCULA LAS VACACIONES PROPORCIONALES A LAS QUE EL TRABAJADOR TENDRÍA DERECHO SEGÚN SU FECHA DE BAJA
    ' SE CALCULAN POR DÍAS COMPLETOS (NO PUEDE SER ALGO PROPORCIONAL)
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If cCONCEPTOS.Item("20A").Capturado Then
                ' en el caso de existir conceptos capturados para las vacaciones, se procede a tomar estos valores como los obtenidos

                With cCONCEPTOS
                    ' A captured Cap1 is a number of days priced at the daily wage. Cap2 is a
                    ' ready amount.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * cTRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total

                    'CALCULA EL EXENTO Y GRAVADO
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With

            Else  ' el trabajador ha seleccionado para pagar vacaciones proporcionales
                ' verifico si ya hay una fecha de aniversario calculada
                Dim ANIVERSARIO As Date = fnUltimoAniversario(cTRABAJADOR.FechaIngreso)
                ' If the leave date falls before that anniversary, counting starts one year
                ' earlier, so the span always ends at the leave date.
                If cTRABAJADOR.FechaBaja < ANIVERSARIO Then ANIVERSARIO = DateAdd(DateInterval.Year, -1, ANIVERSARIO)
                Dim Dias As Integer
                With cCONCEPTOS
                    ' se calcula el factor que corresponde de vacaciones anuales al trabajador
                    ' se calcula el número de días entre la fecha fecha del aniversario hasta la fecha de baja del trabajador
                    Dias = DateDiff(DateInterval.Day, ANIVERSARIO, cTRABAJADOR.FechaBaja) + 1
                    ' Days are counted inclusively from the anniversary to the leave date.
                    ' Example: yearly entitlement 12 and 146 days give 12 / 365 × 146 = 4.8
                    ' days, and with a daily wage of 500 that is 2400. DiasEq keeps its
                    ' fraction, and nothing here rounds it.
                    Dim FactorDiario As Double = cTRABAJADOR.PrestacionVacaciones / 365    ' Factor días necesarios para 1 completar
                    Dim DiasEq As Double = FactorDiario * Dias
                    Dim DVACPROP As Double = DiasEq * cTRABAJADOR.SueldoDiario
                    Dim PRIMAVAC As Double = (DVACPROP + .Item("20A").Total) * (cTRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 is overwritten with the computed day equivalent, replacing any
                    ' captured value.
                    .Item("20A").Cap1 = DiasEq
                    .Item("20A").Total = DVACPROP

                    .Item("PGR1").Total += DVACPROP    ' en base a estos días se pagará la prima vacacional

                    'CALCULA EL EXENTO Y GRAVADO
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With
            End If

        Catch exc As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & exc.Message)
        End Try
    End Function

#End Region

#Region "PRIMA VACACIONAL"

    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' si el global indica que la prima vacacional se calcula proporcional a las vacaciones, realizamos....
            ' calcular prima vacacional al 25% en base a las vacaciones que le han ocasionado
            If gPARAMS02.TipoPrimaVacacional = "P" Then

                ' Only "P" and "A" are handled. Any other value leaves 21, EX21 and EXEN
                ' untouched.
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, cCONCEPTOS, cCONCEPTOSANUALES)

            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                ' calcular prima vacacional por días de aniversarios
                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(cTRABAJADOR, cPERIODO, cCONCEPTOS, cCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ' ESTE TIPO DE PRIMA VACACIONAL SE CALCULA EN BASE A LOS DÍAS PAGADOS EN EL PERIODO 
    ' 4 VECES AL AÑO UNA SIEMPRE
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS         ' conceptos del trabajador en el periodo
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR                ' trabajador
            Dim cPERIODO As CLS_PERIODO = mPERIODO                          ' datos del periodo
            Dim cCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Yearly exempt limit for this premium is 15 times the worker's minimum wage.
            ' Example: a minimum wage of 200 gives 3000.
            Dim LIMITESMI As Double = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15
            ' calculo del monto de la PRIMA VACACIONAL 
            With cCONCEPTOS
                If .Item("21").Capturado Then                               ' si se captura cualquiera de las 3 entradas
                    If .Item("21").Cap1 <> 0 Then

                        ' Captured days are priced at 25 percent of the daily wage. Example: 4
                        ' × 500 × 0.25 = 500.
                        .Item("21").Total = .Item("21").Cap1 * cTRABAJADOR.SueldoDiario * 0.25

                    ElseIf .Item("21").Cap2 <> 0 Then                       ' se maneja como prima ya calculada y sólo se procesa

                        .Item("21").Total = .Item("21").Cap2            ' como un valor exento por proceso del usuario

                    ' Cap3 is a percentage, not an amount. Example: Cap3 30 with vacations of
                    ' 2000 gives 600.
                    ElseIf .Item("21").Cap3 <> 0 Then   ' se calcula la
                        ' prima vacacional como un porcentaje de las vacaciones pagadas en este periodo

                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                    Else
                        .Item("21").Total = 0
                    End If
                Else                                                    ' no es capturado el concepto
                    ' Reads the totals of 20 and 20A, so p_20_VACACIONES_ and
                    ' p_20A_VacacionesProporcion must have run first in the same period.
                    ' Example: (2000 + 400) × 0.25 = 600.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    ' se calcula la prima vacacional como un porcentaje de las vacaciones pagadas en este periodo
                End If
            End With

            Dim EXDISP As Double = 0
            If Not cCONCEPTOSANUALES Is Nothing Then
                Dim CTO As CLS_CONCEPTO = cCONCEPTOSANUALES("EX21")

                ' At the start of the year the whole yearly limit is available. Otherwise the
                ' EX21 amount already accumulated this year is subtracted. Example: limit 3000
                ' with 2200 used leaves 800.
                If cPERIODO.IsAnioInicio Then
                    EXDISP = LIMITESMI
                ElseIf LIMITESMI.ToString = CTO.AcumuladoAnual.ToString Then
                    EXDISP = 0
                Else
                    EXDISP = LIMITESMI - CTO.AcumuladoAnual
                End If

                If EXDISP < 0 Then EXDISP = 0

                ' When fully exempt, nothing is added to PGR1 because the taxable part is 0.
                If EXDISP > cCONCEPTOS.Item("21").Total Then ' el exento del PRIMA VACACIONAL PROPORCIONAL, es mayor que la prima vacacional calculada
                    cCONCEPTOS.Item("EX21").Total = cCONCEPTOS.Item("21").Total         ' el TOTAL SE COLOCA COMO EXENTO
                    cCONCEPTOS.Item("21").Exento = cCONCEPTOS.Item("21").Total       ' se coloca el exento en base al total de días por el factor de vacaciones
                    cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                ElseIf EXDISP > 0 Then      ' teniendo aún exento disponible por lo tanto se ajusta...
                    cCONCEPTOS.Item("EX21").Total = EXDISP
                    cCONCEPTOS.Item("PGR1").Total += (cCONCEPTOS.Item("21").Total - EXDISP)
                    cCONCEPTOS.Item("21").Exento = EXDISP
                    cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                Else        ' si no se tiene contemplado días exentos se hará el neteo de forma normal
                    cCONCEPTOS.Item("EX21").Total = 0
                    cCONCEPTOS.Item("21").Exento = 0
                    cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total
                End If
            Else
                ' With no yearly collection the limit is applied to this period alone, with no
                ' history taken into account.
                If LIMITESMI < cCONCEPTOS.Item("21").Total And cCONCEPTOS.Item("21").Total > 0 Then ' el exento del PRIMA VACACIONAL PROPORCIONAL, es menor que la prima vacacional calculada
                    cCONCEPTOS.Item("EX21").Total = LIMITESMI         ' el LÍMITE SE COLOCA COMO EXENTO
                    cCONCEPTOS.Item("PGR1").Total += (cCONCEPTOS.Item("21").Total - LIMITESMI)
                    cCONCEPTOS.Item("21").Exento = LIMITESMI
                    cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                Else        ' el TOTAL SE COLOCA COMO EXENTO
                    cCONCEPTOS.Item("EX21").Total = cCONCEPTOS.Item("21").Total
                    cCONCEPTOS.Item("21").Exento = cCONCEPTOS.Item("21").Total
                    cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                End If
            End If
            ' Runs after every branch, so the exempt part of the premium always reaches EXEN.
            cCONCEPTOS.Item("EXEN").Total += cCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ' ESTE TIPO DE PRIMA VACACIONAL SE CALCULA EN BASE A LOS DÍAS PAGADOS EN EL PERIODO 
    ' EN BASE AL FACTOR DE VACACIONES EN EL TIEMPO DEL TRABAJADOR SEGÚN SU AÑO DE ANTIGÜEDAD
    ' 4 VECES AL AÑO UNA SIEMPRE
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS         ' conceptos del trabajador en el periodo
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR                ' trabajador
            Dim cPERIODO As CLS_PERIODO = mPERIODO                          ' datos del periodo
            Dim cCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim LIMITESMI As Double = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15
            Dim DIASPA As Integer = 0
            Dim PPA As Integer = 0
            Dim ANTIGUEDAD As Double
            Dim FECHAINICIOLABORAL As Date

            ' A FechaIngreso equal to the default Date value falls back to FechaAlta.
            FECHAINICIOLABORAL = IIf(cTRABAJADOR.FechaIngreso = Nothing, cTRABAJADOR.FechaAlta, cTRABAJADOR.FechaIngreso)

            ' Runs only when the start date is before the period and its day and month, in the
            ' year of the period start, or of the period end when the period crosses new year,
            ' falls inside the period. A 29 February start date makes the date construction
            ' throw in a non-leap year, and the message box below is then shown.
            Dim ANIVPERIODO As Date = New Date(cPERIODO.FechaInicial.Year, FECHAINICIOLABORAL.Month, FECHAINICIOLABORAL.Day)
            If ANIVPERIODO < cPERIODO.FechaInicial Then ANIVPERIODO = New Date(cPERIODO.FechaFinal.Year, FECHAINICIOLABORAL.Month, FECHAINICIOLABORAL.Day)
            If FECHAINICIOLABORAL < cPERIODO.FechaInicial And cPERIODO.FechaInicial <= ANIVPERIODO And cPERIODO.FechaFinal >= ANIVPERIODO Then
                ' Seniority is counted up to two months before the period start, truncated to
                ' whole years, then increased by one. Example: 1,500 days / 365 = 4.1,
                ' truncated to 4, so the table is read with 5.
                ANTIGUEDAD = DateDiff(DateInterval.Day, FECHAINICIOLABORAL, cPERIODO.FechaInicial.AddMonths(-2)) / 365
                ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD)
                ANTIGUEDAD = ANTIGUEDAD + 1


                Dim FILA() As DataRow
                ' Looks up the row for this worker type and seniority. With no matching row
                ' DIASPA and PPA stay 0, so the premium is 0 and all of it is exempt.
                FILA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                If FILA.Length > 0 Then
                    ' CInt rounds table values to whole numbers.
                    DIASPA = CInt(FILA(0).Item("dias_vacaciones"))
                    PPA = CInt(FILA(0).Item("porcentaje_prima"))
                End If

                ' calculo del monto de la PRIMA VACACIONAL 
                With cCONCEPTOS

                    ' Example: 12 days × 500 × (25 / 100) = 1500.
                    .Item("21").Total = DIASPA * cTRABAJADOR.SueldoDiario * (PPA / 100)

                End With

                Dim EXDISP As Double
                If Not cCONCEPTOSANUALES Is Nothing Then
                    Dim CTO As CLS_CONCEPTO = cCONCEPTOSANUALES("EX21")

                    If cPERIODO.IsAnioInicio Then
                        EXDISP = LIMITESMI
                    Else
                        EXDISP = LIMITESMI - CTO.AcumuladoAnual
                    End If

                    If EXDISP < 0 Then EXDISP = 0

                    If EXDISP > cCONCEPTOS.Item("21").Total Then ' el exento del PRIMA VACACIONAL PROPORCIONAL, es mayor que la prima vacacional calculada
                        cCONCEPTOS.Item("EX21").Total = cCONCEPTOS.Item("21").Total         ' el TOTAL SE COLOCA COMO EXENTO
                        cCONCEPTOS.Item("21").Exento = cCONCEPTOS.Item("21").Total       ' se coloca el exento en base al total de días por el factor de vacaciones
                        cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                    Else      ' se ajusta con el exento disponible
                        cCONCEPTOS.Item("EX21").Total = EXDISP
                        cCONCEPTOS.Item("PGR1").Total += (cCONCEPTOS.Item("21").Total - EXDISP)
                        cCONCEPTOS.Item("21").Exento = EXDISP
                        cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                    End If

                Else
                    If LIMITESMI < cCONCEPTOS.Item("21").Total And cCONCEPTOS.Item("21").Total > 0 Then ' el exento del PRIMA VACACIONAL PROPORCIONAL, es menor que la prima vacacional calculada
                        cCONCEPTOS.Item("EX21").Total = LIMITESMI         ' el LÍMITE SE COLOCA COMO EXENTO
                        cCONCEPTOS.Item("PGR1").Total += (cCONCEPTOS.Item("21").Total - LIMITESMI)
                        cCONCEPTOS.Item("21").Exento = LIMITESMI
                        cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                    Else        ' el TOTAL SE COLOCA COMO EXENTO
                        cCONCEPTOS.Item("EX21").Total = cCONCEPTOS.Item("21").Total
                        cCONCEPTOS.Item("21").Exento = cCONCEPTOS.Item("21").Total
                        cCONCEPTOS.Item("21").Gravado = cCONCEPTOS.Item("21").Total - cCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' This line sits outside the anniversary test, so it runs in every period,
            ' whatever EX21 holds at that point.
            cCONCEPTOS.Item("EXEN").Total += cCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS         ' conceptos del trabajador en el periodo
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR                ' trabajador
            Dim cPERIODO As CLS_PERIODO = mPERIODO                          ' datos del periodo

            ' calculo del monto de la PRIMA VACACIONAL 
            With cCONCEPTOS
                If .Item("21A").Capturado Then                                              ' si se captura cualquiera de las 3 entradas
                    ' Both days (Cap1) and percentage (Cap2) must be nonzero. Otherwise a
                    ' nonzero Cap3 is taken as a ready amount. Example: 10 × 400 × 25 / 100 =
                    ' 1000.
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then

                        .Item("21A").Total = .Item("21A").Cap1 * cTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)

                    ElseIf .Item("21A").Cap3 <> 0 Then                                     ' se maneja como prima ya calculada y sólo se procesa
                        ' como un valor exento por proceso del usuario
                        .Item("21A").Total = .Item("21A").Cap3

                    End If
                End If
                ' The whole Total goes to PGR1. When nothing is captured, it is the Total the
                ' concept already held.
                .Item("PGR1").Total += .Item("21A").Total

                'CALCULA EL EXENTO Y GRAVADO
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "PREMIO POR PRODUCTIVIDAD"

    ' REGLA PARA EL RUBRO DE PREMIO POR PRODUCTIVIDAD
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            'recordar que los datos extras se toman de la tabla 
            'que se capturó desde la pantalla de "entrada de datos", y que para el cálculo se toma en la tabla gdtDATOsEXTRAS

            With cCONCEPTOS
                ' When captured, Cap1 is used as a ready amount.
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    Dim dafi As Double = 0
                    Dim fifi() As DataRow
                    ' Only the first extra-data row for the worker key is read. A null bonus
                    ' is taken as 0.
                    fifi = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & cTRABAJADOR.Clave.Trim & "'")

                    If fifi.Length > 0 Then

                        dafi = IIf(IsDBNull(fifi(0).Item("bono_productividad")) = False, fifi(0).Item("bono_productividad"), 0)

                    End If

                    ' Only for period categories starting with "Q" and only for the listed
                    ' keys on the given sequence. For every other worker the Total keeps the
                    ' value it had on entry.
                    If Mid(cPERIODO.Categoria, 1, 1) = "Q" Then
                        If cPERIODO.SecuenciaActual = 2 Then
                            If cTRABAJADOR.Clave.Trim = "000006" Or cTRABAJADOR.Clave.Trim = "000199" Or cTRABAJADOR.Clave.Trim = "000307" Then
                                .Item("22").Total = dafi
                            End If
                        End If
                        If cPERIODO.SecuenciaActual = 1 Then
                            If cTRABAJADOR.Clave.Trim = "000302" Then
                                .Item("22").Total = dafi
                            End If
                        End If
                    End If

                End If

                'CALCULA EL EXENTO Y GRAVADO
                .Item("22").Exento = 0
                ' Unlike the other concepts in this file, this one adds nothing to PGR1.
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
