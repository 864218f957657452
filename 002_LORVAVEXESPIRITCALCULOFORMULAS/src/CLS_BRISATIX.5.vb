Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRISATIX : Implements I_FORMULARIO


    ''************************************************************************************************************************************ 
    ''INICIA FUNCIONES VACACIONES PRIMA VACACIONAL AGUINALDO PREMIOS X PROD Y COMPENSACION puntual PARA ADMON Y VIGILANCIA (F)
    ''************************************************************************************************************************************ 
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Pays regular vacation days at the daily wage, either from a capture or from the DVAC
        ' day count, and adds the amount to PGR1 as fully taxable. Any exception is shown in a
        ' message box and swallowed, leaving concepts partly updated.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc : oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO : oPERIODO = mPERIODO

            Dim vSalTotVac As Double : Dim vSumFaltVac As Double
            ''''Revision vacaciones a pagar
            vSalTotVac = 0
            vSumFaltVac = 0

            ''''Revision si esta capturado
            If oCONCEPTOS.ITEM("20").Capturado = True Then
                ' A captured zero also clears the DVAC day count, so later functions that read
                ' DVAC see no vacation days.
                If oCONCEPTOS.ITEM("20").Cap1 = 0 Then
                    oCONCEPTOS.ITEM("20").Total = 0
                    oCONCEPTOS.ITEM("DVAC").Cap1 = 0
                    oCONCEPTOS.ITEM("DVAC").Total = 0
                ElseIf oCONCEPTOS.ITEM("20").Cap1 <> 0 Then
                    ' Captured Cap1 is a day count and is paid at the daily wage. Example: 5
                    ' days × 400 gives 2,000, and DVAC records the 5 days.
                    oCONCEPTOS.ITEM("20").Total = oCONCEPTOS.ITEM("20").Cap1 * oTRABAJADOR.SueldoDiario
                    oCONCEPTOS.ITEM("DVAC").Cap1 = oCONCEPTOS.ITEM("20").Cap1
                    oCONCEPTOS.ITEM("DVAC").Total = oCONCEPTOS.ITEM("20").Cap1
                ElseIf oCONCEPTOS.ITEM("20").Cap2 <> 0 Then
                    oCONCEPTOS.ITEM("20").Total = oCONCEPTOS.ITEM("20").Cap2
                End If

            Else

                ''''No tiene vacaciones capturadas se revisa si tiene vacaciones a pagar
                If oCONCEPTOS.ITEM("DVAC").Total > 0 Then
                    ''''Existe Dias de vacaciones a pagar
                    vSalTotVac = oCONCEPTOS.ITEM("DVAC").Total

                    ''''Es fin de semana
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" Then
                        oCONCEPTOS.ITEM("20").Total = oTRABAJADOR.SueldoDiario * vSalTotVac
                        oCONCEPTOS.ITEM("20").Cap1 = vSalTotVac
                        oCONCEPTOS.ITEM("20").Cap2 = vSumFaltVac
                    Else

                        vSumFaltVac = 0
                        oCONCEPTOS.ITEM("20").Total = oTRABAJADOR.SueldoDiario * vSalTotVac
                        oCONCEPTOS.ITEM("20").Cap1 = vSalTotVac
                        oCONCEPTOS.ITEM("20").Cap2 = vSumFaltVac

                    End If

                Else
                    ''Ajuste para la version VCC puesto que varian los dias de este concepto clave 20 entre una
                    ''vacacion y la otra el dia 13 tiene un valor de 3 mientras que en otro puede variar

                    oCONCEPTOS.ITEM("20").Total = 0
                    oCONCEPTOS.ITEM("20").Cap1 = 0
                    oCONCEPTOS.ITEM("20").Cap2 = 0
                End If

            End If

            ''****************************************************************************************************************
            ''Actualizar Conceptos de Acumulados primera parte
            ''****************************************************************************************************************


            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("20").Total

            oCONCEPTOS.ITEM("20").Exento = 0
            oCONCEPTOS.ITEM("20").Gravado = oCONCEPTOS.ITEM("20").Total - oCONCEPTOS.ITEM("20").Exento

        Catch ex As Exception
            ' The error is only displayed, and the caller continues with whatever values were
            ' already written.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays unused vacation days at the daily wage, from a capture or from DVAC, fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS

            ''''Revision si esta capturado
            If oCONCEPTOS.ITEM("20A").Capturado = True Then
                If oCONCEPTOS.ITEM("20A").Cap1 = 0 Then
                    oCONCEPTOS.ITEM("20A").Total = 0
                    oCONCEPTOS.ITEM("DVAC").Cap1 = 0
                    oCONCEPTOS.ITEM("DVAC").Total = 0
                ElseIf oCONCEPTOS.ITEM("20A").Cap1 <> 0 Then
                    oCONCEPTOS.ITEM("20A").Total = oCONCEPTOS.ITEM("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    ' Captured unused days are added to DVAC rather than replacing it, so DVAC
                    ' carries the days of both concepts.
                    oCONCEPTOS.ITEM("DVAC").Total += oCONCEPTOS.ITEM("20A").Cap1
                Else
                    oCONCEPTOS.ITEM("20A").Total = 0
                    oCONCEPTOS.ITEM("DVAC").Total += oCONCEPTOS.ITEM("20A").Cap1
                End If

            Else
                ''No tiene vacaciones capturadas se revisa si tiene vacaciones a pagar
                oCONCEPTOS.ITEM("20A").Total = (mTRABAJADOR.SueldoDiario * oCONCEPTOS.ITEM("DVAC").Total)
                oCONCEPTOS.ITEM("20A").Cap1 = oCONCEPTOS.ITEM("DVAC").Total

            End If

            ''****************************************************************************************************************
            ''Actualizar Conceptos de Acumulados primera parte
            ''****************************************************************************************************************

            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("20A").Total

            oCONCEPTOS.ITEM("20A").Exento = 0
            oCONCEPTOS.ITEM("20A").Gravado = oCONCEPTOS.ITEM("20A").Total - oCONCEPTOS.ITEM("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Vacation bonus, taken only from capture 1 and fully taxable.
    ''' </summary>
    Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc : oTRABAJADOR = mTRABAJADOR

            '''' Iniciar
            oCONCEPTOS.ITEM("20B").Total = 0

            ''''Gratificaciones por vacaciones
            If oCONCEPTOS.ITEM("20B").Capturado Then oCONCEPTOS.ITEM("20B").Total = oCONCEPTOS.ITEM("20B").Cap1
            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("20B").Total

            oCONCEPTOS.ITEM("20B").Exento = 0
            oCONCEPTOS.ITEM("20B").Gravado = oCONCEPTOS.ITEM("20B").Total - oCONCEPTOS.ITEM("20B").Exento

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the seventh-day share of vacation in S periods, from a capture or from concept 20's
    ''' days.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc : oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO : oPERIODO = mPERIODO


            ' Only periods whose category starts with S are handled. Any other period exits
            ' before 20C or PGR1 is touched, so 20C keeps its existing values.
            If Mid(oPERIODO.Categoria, 1, 1) <> "S" Then Exit Function

            ''''Vacaciones en septimo dia
            If oCONCEPTOS.ITEM("20C").Capturado Then
                oCONCEPTOS.ITEM("20C").Total = oCONCEPTOS.ITEM("20C").Cap1
            Else

                Dim vValor As Double
                ' Days come from concept 20's Cap1, so p_20_VACACIONES_ must run before this
                ' in the same calculation. Otherwise this reads a stale or zero day count.
                vValor = oCONCEPTOS.ITEM("20").Cap1
                oCONCEPTOS.ITEM("20C").Cap1 = vValor
                oCONCEPTOS.ITEM("20C").Total = vValor * oTRABAJADOR.SueldoDiario
                ' The seventh-day vacation days are added to the running SEPD total, so
                ' repeated runs without a reset add them again.
                oCONCEPTOS.ITEM("SEPD").Total += vValor

            End If
            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("20C").Total

            oCONCEPTOS.ITEM("20C").Exento = 0
            oCONCEPTOS.ITEM("20C").Gravado = oCONCEPTOS.ITEM("20C").Total - oCONCEPTOS.ITEM("20C").Exento

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the vacation premium from a capture, or otherwise by the TipoPrimaVacacional
    ''' parameter: P proportional, A anniversary, C captured. It then splits the exempt part
    ''' into EX21.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOSANUAL = mCONCEPTOSANUALES

            ''''Prima vacacional
            If oCONCEPTOS.ITEM("21").Capturado = True Then

                If oCONCEPTOS.ITEM("21").Cap1 = 0 Then
                    oCONCEPTOS.ITEM("21").Total = 0

                ElseIf oCONCEPTOS.ITEM("21").Cap1 <> 0 Then
                    ''''Se le agrego la condición de tomar el porcentaje de prima del asalariado en lugar del porcentaje de prima del 
                    ''''trabajador lo anterior debido a que se calcula en primera instancia la cuota diaria y a esta se le aplica el factor de
                    ''''integración para obtener el salario integrado
                    oCONCEPTOS.ITEM("21").Total = oCONCEPTOS.ITEM("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)

                ElseIf oCONCEPTOS.ITEM("21").Cap2 <> 0 Then
                    ''''Se le agrego la condición de tomar el porcentaje de prima del asalariado en lugar del porcentaje de prima del 
                    ''''trabajador lo anterior debido a que se calcula en primera instancia la cuota diaria y a esta se le aplica el factor de
                    ''''integración para obtener el salario integrado
                    oCONCEPTOS.ITEM("21").Total = oCONCEPTOS.ITEM("21").Cap1 * oTRABAJADOR.SueldoDiario * (oCONCEPTOS.ITEM("21").Cap2 / 100)

                Else
                    oCONCEPTOS.ITEM("21").Total = oCONCEPTOS.ITEM("21").Cap3

                End If

                Dim vValor As Double
                vValor = IIf(oCONCEPTOS.ITEM("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ''Prima vacacional
                oCONCEPTOS.ITEM("EX21").Total = 0
                If oCONCEPTOS.ITEM("21").Total > 0 Then
                    ''********************************************************************************************************
                    ''EXENTO
                    ''********************************************************************************************************

                    Dim vExcento As Double
                    If oCONCEPTOSANUAL IsNot Nothing Then
                        Dim oCONCEPTOANUAL As CLS_CONCEPTO : oCONCEPTOANUAL = oCONCEPTOSANUAL.ITEM("EX21")
                        ' In the first period of the year the whole cap is available. Later,
                        ' the exempt amount already accumulated in EX21 this year is
                        ' subtracted. Example: cap 1,500 and accumulated 900 leave 600.
                        If oPERIODO.IsAnioInicio Then
                            vExcento = vValor
                        Else
                            If vValor.ToString = oCONCEPTOANUAL.AcumuladoAnual.ToString Then
                                vExcento = 0
                            Else
                                vExcento = vValor - oCONCEPTOANUAL.AcumuladoAnual
                            End If
                        End If

                        ' Once the accumulated exempt amount exceeds the cap, nothing more is
                        ' exempt, and the negative remainder is held at zero.
                        If vExcento < 0 Then vExcento = 0
                        ' When the remaining cap exceeds the premium, the whole premium is
                        ' exempt and its taxable part is 0.
                        If vExcento > oCONCEPTOS.ITEM("21").Total Then
                            oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                            oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                            oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                        Else
                            If vExcento > 0 Then
                                oCONCEPTOS.ITEM("EX21").Total = vExcento
                                ' Only the taxable excess over the exempt part is added to
                                ' PGR1 here.
                                oCONCEPTOS.ITEM("PGR1").Total += (oCONCEPTOS.ITEM("21").Total - vExcento)
                                oCONCEPTOS.ITEM("21").Exento = vExcento
                                oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                            Else
                                oCONCEPTOS.ITEM("EX21").Total = 0
                                oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("21").Total
                                oCONCEPTOS.ITEM("21").Exento = 0
                                oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual figures the full cap applies to this run alone, with
                        ' no previous accumulation taken into account.
                        If oCONCEPTOS.ITEM("21").Total > vValor And oCONCEPTOS.ITEM("21").Total > 0 Then
                            oCONCEPTOS.ITEM("EX21").Total = vValor
                            oCONCEPTOS.ITEM("PGR1").Total += (oCONCEPTOS.ITEM("21").Total - vValor)

                            oCONCEPTOS.ITEM("21").Total = oCONCEPTOS.ITEM("21").Total
                            oCONCEPTOS.ITEM("21").Exento = vValor
                            oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                        Else
                            oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                            oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                            oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                        End If
                    End If
                End If
            Else
                ''''No hay vacaciones capturadas, se tendrán que calcular y dependiendo del parámetro generado se hará el cálculo
                ''************************************************************************************************************
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUAL)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUAL)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUAL)

                End If
            End If

            ' With a zero premium, DPVA keeps its previous value.
            If (oCONCEPTOS.ITEM("21").Total = 0) Then Exit Function

            ' DPVA receives the premium's day count, not its amount.
            oCONCEPTOS.ITEM("DPVA").Total = oCONCEPTOS.ITEM("21").Cap1

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''''Prima vacacional proporcional
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional premium on this period's vacation days or amounts, with the exempt part
        ' limited by the yearly cap.
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc : oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO : oPERIODO = mPERIODO
            Dim oCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS : oCONCEPTOSANUAL = mCONCEPTOSANUALES

            ''*********************************************************************************************************************
            ''''En version VCC el dia de vacaciones puede variar, situación distinta a otras versiones donde la variación de días
            ''''alude mas que todo a la antigüedad del trabajador, en VCC se toma el factor de integración en base a los días laborados
            ''*********************************************************************************************************************


            ''''Se revisa cuantos dias de vacaciones hay por pagar ya que consideramos que son proporcionales
            Dim vValor As Double : Dim vExcento As Double
            Dim vDiasVacac As Double

            vValor = IIf(oCONCEPTOS.ITEM("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' The day count is the sum of the Cap1 values of concepts 20 and 20A, so both
            ' vacation functions must already have run. Example: 6 + 4 gives 10 days.
            vDiasVacac = oCONCEPTOS.ITEM("20").Cap1 + oCONCEPTOS.ITEM("20A").Cap1


            ''*************************************************************************************************
            ''''Ya que en VCC varían los dias por vacación y se toma directamente de la captura
            ''''en base o bien, se toma del total que dependiendo del método de cálculo este sera
            ''''En base a salario neto o bien en base a cuota diaria, que fue el caso que se tomo
            ''*************************************************************************************************
            If vDiasVacac <> 0 Then

                ' Example: 10 days × daily wage 400 × 25 / 100 gives 1,000.
                oCONCEPTOS.ITEM("21").Total = vDiasVacac * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                ''Guardamos las cantidades para control del reporte
                oCONCEPTOS.ITEM("21").Cap1 = vDiasVacac
                oCONCEPTOS.ITEM("21").Cap2 = oTRABAJADOR.f_pvaca
                oCONCEPTOS.ITEM("21").Cap3 = 0
            Else

                ' Without a day count, the premium is a percentage of the vacation amounts
                ' already paid. Example: (4,000 + 0) × 25 / 100 gives 1,000, and Cap3 keeps
                ' the 4,000 base for the report.
                oCONCEPTOS.ITEM("21").Total = (oCONCEPTOS.ITEM("20").Total + oCONCEPTOS.ITEM("20A").Total) * (oTRABAJADOR.f_pvaca / 100)
                ''Guardamos las cantidades para control del reporte
                oCONCEPTOS.ITEM("21").Cap1 = 0
                oCONCEPTOS.ITEM("21").Cap2 = oTRABAJADOR.f_pvaca
                oCONCEPTOS.ITEM("21").Cap3 = (oCONCEPTOS.ITEM("20").Total + oCONCEPTOS.ITEM("20A").Total)
            End If

            ''************************************************************************************************************
            ''''Si existe ya acumulado exento al día de la última nómina, se resta el valor del prestado.
            ''************************************************************************************************************

            ''********************************************************************************************************
            ''EXENTO
            ''********************************************************************************************************
            If oCONCEPTOSANUAL IsNot Nothing Then
                Dim oCONCEPTOANUAL As CLS_CONCEPTO : oCONCEPTOANUAL = oCONCEPTOSANUAL.ITEM("EX21")
                If oPERIODO.IsAnioInicio Then
                    vExcento = vValor
                Else
                    vExcento = vValor - oCONCEPTOANUAL.AcumuladoAnual

                End If

                If vExcento < 0 Then vExcento = 0

                If vExcento > oCONCEPTOS.ITEM("21").Total Then
                    oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                Else
                    If vExcento > 0 Then
                        oCONCEPTOS.ITEM("EX21").Total = vExcento
                        oCONCEPTOS.ITEM("21").Exento = vExcento
                        oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                    Else
                        oCONCEPTOS.ITEM("EX21").Total = 0
                        oCONCEPTOS.ITEM("21").Exento = 0
                        oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                    End If
                End If
            Else
                If oCONCEPTOS.ITEM("21").Total > vValor And oCONCEPTOS.ITEM("21").Total > 0 Then
                    oCONCEPTOS.ITEM("EX21").Total = vValor
                    oCONCEPTOS.ITEM("21").Exento = vValor
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                Else
                    oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''''Prima vacacional aniversario
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary premium, paid once a year in the window set by Frecuencia_PrimaVac, with
        ' days and percent looked up by worker type and seniority.
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc : oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO : oPERIODO = mPERIODO
            Dim oCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS : oCONCEPTOSANUAL = mCONCEPTOSANUALES


            Dim dr() As DataRow
            Dim dFecha As Date
            Dim vAños As Double
            Dim vDiasVaca As Integer = 0
            Dim vPorcPrVac As Integer = 0

            Dim vExcento As Double
            Dim vValor As Double

            Dim vFechaActualAniver As String
            Dim vFechaInicioMesNom As Date
            Dim vFechaFinMesNom As Date
            Dim vPagarOk As Boolean = False

            ' The yearly exempt cap is 15 times the daily UMA or the daily minimum wage,
            ' chosen by the concept's Exento_UMA flag. Example: a daily UMA of 100 gives
            ' 1,500.
            vValor = IIf(oCONCEPTOS.ITEM("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ''''Revision primera de dia bisiesto
            dFecha = IIf(oTRABAJADOR.FechaIngreso = #12:00:00 AM#, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)
            ' In a non-leap period, a 29 February hire date moves to 28 February so the
            ' anniversary text for this year can still be parsed.
            If oPERIODO.IsBisiesto = False And dFecha.Day.ToString = "29" And dFecha.Month.ToString = "2" Then dFecha = dFecha.AddDays(-1)

            ' The anniversary is built as day/month/year text and read back with CDate, which
            ' parses by the current culture. This relies on a day-first date format, and so do
            ' the month bounds below.
            vFechaActualAniver = dFecha.Day.ToString & "/" & dFecha.Month.ToString & "/" & oPERIODO.Ejercicio.ToString.Trim

            ''Se revisa de acuerdo al valor del parámetro de frecuencia de pago de prima vacacional
            ''Dias de la nómina, pago único al año

            ''Busqueda de vacaciones por frecuencia anual
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                vFechaInicioMesNom = oPERIODO.FechaInicial
                vFechaFinMesNom = oPERIODO.FechaFinal
                vPagarOk = True
            End If

            ''Busqueda de vacaciones por frecuencia mensual
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ''Establecemos el primer y ultimo dia del mes de la nomina
                vFechaInicioMesNom = CDate("1" & "/" & CStr(oPERIODO.MesAcumula) & "/" & CStr(oPERIODO.Ejercicio))
                ' The month end is taken from Dias_Mes, so a 28-, 29-, 30- or 31-day month
                ' closes on its real last day.
                vFechaFinMesNom = CDate(CStr(oPERIODO.Dias_Mes) & "/" & CStr(oPERIODO.MesAcumula) & "/" & CStr(oPERIODO.Ejercicio))

                ''Evaluamos si el pago de vacaciones se tiene que dar al primer o ultimo dia del mes de la nomina
                If oPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then vPagarOk = True
                If oPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then vPagarOk = True
            End If


            ''''Si hay vacaciones por pagar y la fecha inicial de pago de vacaciones es anterior y la actual es inferior o igual
            ''''a la fecha actual y la fecha final del mes de la nomina son posteriores a la actual, obtenemos el dato de vacaciones
            If vPagarOk = True And dFecha < vFechaInicioMesNom And (vFechaInicioMesNom) <= CDate(vFechaActualAniver) And (vFechaFinMesNom) >= CDate(vFechaActualAniver) Then

                ' Seniority is counted in whole 365-day years from the hire date to two months
                ' before the period start, and then one is added. The key is therefore the
                ' service year being completed. Example: 1,000 days gives 2.74, truncated to
                ' 2, key 3.
                vAños = DateDiff(DateInterval.Day, dFecha, oPERIODO.FechaInicial.AddMonths(-2)) / 365
                ''************************************************************************************************************************
                ''''Se añade para que tome únicamente ele entero inferior y no el decimal por que encuentra el dia correcto
                ''''en la tabla de prima vacacional, se queda sin decimales el entero menor y no se aplica el redondeo . 
                ''************************************************************************************************************************
                vAños = Decimal.Truncate(vAños)
                vAños = vAños + 1

                ''Con los años de antiguedad se buscan las vacaciones y el porcentaje de prima vacacional
                ''''Revisamos si lo trabajadores tienen vacaciones variables segun la fecha de ingreso(Antiguedad)
                ''''tambien checamos si tienen tipo de trabajador con el factor de integración, en caso de haber uno
                ''''de estos dos aplicamos la funcion de ANIVERSARIO
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAños & "'")
                If dr.Length > 0 Then
                    vDiasVaca = dr(0).Item("dias_vacaciones")
                    vPorcPrVac = dr(0).Item("porcentaje_prima")
                End If

                ' Example: 12 days × daily wage 400 × 25 / 100 gives 1,200.
                oCONCEPTOS.ITEM("21").Total = vDiasVaca * oTRABAJADOR.SueldoDiario * (vPorcPrVac / 100)
                ''Guardamos las cantidades para control del reporte
                oCONCEPTOS.ITEM("21").Cap1 = vDiasVaca

                ''************************************************************************************************************
                ''Si existe ya acumulado exento al día de la última nómina, se resta el valor del prestado.
                ''************************************************************************************************************

                ''********************************************************************************************************
                ''EXENTO
                ''********************************************************************************************************
                If oCONCEPTOSANUAL IsNot Nothing Then
                    Dim oCONCEPTOANUAL As CLS_CONCEPTO : oCONCEPTOANUAL = oCONCEPTOSANUAL.ITEM("EX21")
                    If oPERIODO.IsAnioInicio Then
                        vExcento = vValor
                    Else
                        If vValor.ToString.Trim = oCONCEPTOANUAL.AcumuladoAnual.ToString.Trim Then
                            vExcento = 0
                        Else
                            vExcento = vValor - oCONCEPTOANUAL.AcumuladoAnual
                        End If

                    End If

                    If vExcento < 0 Then vExcento = 0

                    If vExcento > oCONCEPTOS.ITEM("21").Total Then
                        oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                        oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                        oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                    Else
                        If vExcento > 0 Then
                            oCONCEPTOS.ITEM("EX21").Total = vExcento
                            oCONCEPTOS.ITEM("21").Exento = vExcento
                            oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                        ElseIf vExcento = 0 Then
                            oCONCEPTOS.ITEM("EX21").Total = 0
                            oCONCEPTOS.ITEM("21").Exento = 0
                            oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                        End If
                    End If
                Else
                    If oCONCEPTOS.ITEM("21").Total > vValor And oCONCEPTOS.ITEM("21").Total > 0 Then
                        oCONCEPTOS.ITEM("EX21").Total = vValor
                        oCONCEPTOS.ITEM("PGR1").Total += (oCONCEPTOS.ITEM("21").Total - vValor)

                        oCONCEPTOS.ITEM("21").Exento = vValor
                        oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                    Else
                        oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                        oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                        oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                    End If
                End If
            End If

            ' This runs even when no premium was computed above. EX21 is not reset in this
            ' function, so EXEN receives whatever EX21 already holds.
            oCONCEPTOS.ITEM("EXEN").Total += oCONCEPTOS.ITEM("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''''Caso de la prima vacacional capturada en la variable de captura 3
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Takes the premium total already present in concept 21 and only splits it into exempt
        ' and taxable parts before adding the exempt part to EXEN.
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc : oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO : oPERIODO = mPERIODO
            Dim oCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS : oCONCEPTOSANUAL = mCONCEPTOSANUALES

            Dim vValor As Double

            vValor = IIf(oCONCEPTOS.ITEM("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim vExcento As Double

            ''************************************************************************************************************
            ''''Si existe ya acumulado exento al día de la última nómina, se resta el valor del prestado.
            ''************************************************************************************************************

            ''********************************************************************************************************
            ''EXENTO
            ''********************************************************************************************************
            If oCONCEPTOSANUAL IsNot Nothing Then
                Dim oCONCEPTOANUAL As CLS_CONCEPTO : oCONCEPTOANUAL = oCONCEPTOSANUAL.ITEM("EX21")
                If oPERIODO.IsAnioInicio Then
                    vExcento = vValor
                Else
                    vExcento = vValor - oCONCEPTOANUAL.AcumuladoAnual
                End If

                If vExcento < 0 Then vExcento = 0

                If vExcento > oCONCEPTOS.ITEM("21").Total Then
                    oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                Else
                    oCONCEPTOS.ITEM("EX21").Total = vExcento
                    oCONCEPTOS.ITEM("21").Exento = vExcento
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                End If
            Else
                If oCONCEPTOS.ITEM("21").Total > vValor And oCONCEPTOS.ITEM("21").Total > 0 Then
                    oCONCEPTOS.ITEM("EX21").Total = vValor
                    oCONCEPTOS.ITEM("21").Exento = vValor
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                Else
                    oCONCEPTOS.ITEM("EX21").Total = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Exento = oCONCEPTOS.ITEM("21").Total
                    oCONCEPTOS.ITEM("21").Gravado = oCONCEPTOS.ITEM("21").Total - oCONCEPTOS.ITEM("21").Exento
                End If
            End If

            oCONCEPTOS.ITEM("EXEN").Total += oCONCEPTOS.ITEM("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity award from the first nonzero capture, fully taxable.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS

            ''''Premio x productividad cuando es fijo se registra directo en la captura 1
            If oCONCEPTOS.ITEM("22").Cap1 <> 0 Then
                ' Capture 1 takes priority, then 2, then 3. When all three are zero, Total is
                ' left as it was and that value is still added to PGR1.
                oCONCEPTOS.ITEM("22").Total = oCONCEPTOS.ITEM("22").Cap1
            ElseIf oCONCEPTOS.ITEM("22").Cap2 <> 0 Then
                oCONCEPTOS.ITEM("22").Total = oCONCEPTOS.ITEM("22").Cap2
            ElseIf oCONCEPTOS.ITEM("22").Cap3 <> 0 Then
                oCONCEPTOS.ITEM("22").Total = oCONCEPTOS.ITEM("22").Cap3
            End If

            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("22").Total

            oCONCEPTOS.ITEM("22").Exento = 0
            oCONCEPTOS.ITEM("22").Gravado = oCONCEPTOS.ITEM("22").Total - oCONCEPTOS.ITEM("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation as a fixed amount or prorated by days worked, fully taxable.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS

            ''''Variable numerica
            If oCONCEPTOS.ITEM("23").Cap1 <> 0 Then
                oCONCEPTOS.ITEM("23").Total = oCONCEPTOS.ITEM("23").Cap1

                ''''Dias laborados
            ElseIf oCONCEPTOS.ITEM("23").Cap2 <> 0 Then
                ' Cap2 is a monthly amount prorated over a 30-day month by the DNOM days.
                ' Example: 3,000 / 30 × 15 gives 1,500.
                oCONCEPTOS.ITEM("23").Total = (oCONCEPTOS.ITEM("23").Cap2 / 30) * oCONCEPTOS.ITEM("DNOM").Total

            End If

            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("23").Total

            oCONCEPTOS.ITEM("23").Exento = 0
            oCONCEPTOS.ITEM("23").Gravado = oCONCEPTOS.ITEM("23").Total - oCONCEPTOS.ITEM("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance amount from capture 1, fully taxable.
    ''' </summary>
    Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS

            ' When not captured, Total keeps its existing value and that value is added to
            ' PGR1.
            If oCONCEPTOS.ITEM("23A").Capturado Then oCONCEPTOS.ITEM("23A").Total = oCONCEPTOS.ITEM("23A").Cap1
            oCONCEPTOS.ITEM("PGR1").Total += oCONCEPTOS.ITEM("23A").Total

            oCONCEPTOS.ITEM("23A").Exento = 0
            oCONCEPTOS.ITEM("23A").Gravado = oCONCEPTOS.ITEM("23A").Total - oCONCEPTOS.ITEM("23A").Exento

        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed fund from the first nonzero capture, kept out of the taxable totals.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS : oCONCEPTOS = mCONCEPTOS

            ''Variable total, dias a pagar
            If oCONCEPTOS.ITEM("24").Cap1 <> 0 Then
                oCONCEPTOS.ITEM("24").Total = oCONCEPTOS.ITEM("24").Cap1

            ElseIf oCONCEPTOS.ITEM("24").Cap2 <> 0 Then
                oCONCEPTOS.ITEM("24").Total = oCONCEPTOS.ITEM("24").Cap2

            ElseIf oCONCEPTOS.ITEM("24").Cap3 <> 0 Then
                oCONCEPTOS.ITEM("24").Total = oCONCEPTOS.ITEM("24").Cap3

            End If

            ' The fund is not added to PGR1, and both its exempt and taxable parts are 0.
            oCONCEPTOS.ITEM("24").Exento = 0
            oCONCEPTOS.ITEM("24").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''************************************************************************************************************************************ 
    ''TERMINA FUNCIONES VACACIONES PRIMA VACACIONAL AGUINALDO PREMIOS X PROD Y COMPENSACION puntual PARA ADMON Y VIGILANCIA (F)
    ''************************************************************************************************************************************ 

End Class
