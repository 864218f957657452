Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.NOMINA

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "FORMULAS_F51_YA_OK"
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim olTrabajador As CLS_TRABAJADORc
        Dim moConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTipoPeriodo As CLS_PERIODO
        Dim oConcAnual As CLS_COLLECTION_CONCEPTOS

        Try
            olTrabajador = mTRABAJADOR
            moConceptos = mCONCEPTOS
            oTipoPeriodo = mPERIODO
            oConcAnual = mANUALES

            Dim SdoTope As Double, tope As Double
            Dim SueldoGravado As Double, IsptNomina As Double, IsptAcum As Double, IsptTotal As Double
            Dim SubsNomina As Double, SubsAcum As Double, SubsTotal As Double
            Dim Sueldo As Double
            Dim d21 As Double
            Dim Sueldos As Double
            Dim Excluidos As Double
            Dim ExcluidosAcum As Double

            Sueldos = moConceptos("DVIG").Total + moConceptos("DVAC").Total + moConceptos("DPEND").Total + moConceptos("DPXP").Total
            ExcluidosAcum = oConcAnual("DVIG").AcumuladoMensual + oConcAnual("DPEND").AcumuladoMensual + oConcAnual("DVAC").AcumuladoMensual + oConcAnual("DPXP").AcumuladoMensual

            If oTipoPeriodo.IsMesInicio Then
                If Sueldos > 0 Then
                    ' First period of the month: taxable pay over days paid, scaled to 30 days.
                    ' For example, 7500 over 15 days gives a 15000 monthly equivalent. With zero
                    ' days the base stays 0 instead of dividing by zero.
                    Sueldo = ((moConceptos("PGR1").Total + moConceptos("PSGR").Total) / Sueldos) * 30
                Else
                    Sueldo = 0
                End If
            Else
                ' After the first period the monthly equivalent uses taxable pay to date over days
                ' to date. For example, 7500 already paid for 15 days plus 7500 now for 16 days
                ' gives 15000 / 31 * 30 = 14516.13.
                Sueldo = moConceptos("PGR1").Total + oConcAnual.Item("PGR1").AcumuladoMensual + moConceptos("PSGR").Total + oConcAnual.Item("PSGR").AcumuladoMensual


                If Sueldos + ExcluidosAcum <> 0.0 Then
                    Sueldo = Sueldo / (Sueldos + ExcluidosAcum)
                    Sueldo = Sueldo * 30
                Else
                    Sueldo = 0
                End If
            End If

            ' A nonzero PGR1 Cap1 overrides both branches above. The monthly equivalent is then
            ' rebuilt from the captured amount and the current days only, without accumulated pay
            ' or PSGR.
            If moConceptos("PGR1").Cap1 <> 0.0 Then
                moConceptos("PGR1").Total = moConceptos("PGR1").Cap1
                If Sueldos <> 0.0 Then
                    Sueldo = moConceptos("PGR1").Total / Sueldos * 30
                Else
                    Sueldo = 0
                End If
            End If



            Dim olTablaISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Sueldo)
            Dim olTablaSUB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Sueldo)
            Dim olTablaSUBS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Sueldo)

            SdoTope = olTablaISR.LimiteInferior
            d21 = olTablaISR.CuotaFija
            tope = olTablaISR.Excedente / 100

            ' Bracket formula: (base - lower limit) * rate + fixed quota. For example, base 15000,
            ' lower limit 10000, rate 20 and fixed quota 1000 give 2000. The result is a 30-day
            ' amount that is prorated to days just below.
            SueldoGravado = (Sueldo - SdoTope) * tope + d21
            If oTipoPeriodo.IsMesInicio Then
                moConceptos("IMP1").Total = SueldoGravado / 30 * Sueldos
            Else
                ' Later periods compute the tax for all days paid so far this month, then subtract
                ' the IMP1 already withheld, so this period carries only the difference. For
                ' example, tax 1500 on the month to date less 700 already withheld leaves 800. The
                ' result can be negative if the monthly equivalent drops.
                moConceptos("IMP1").Total = (SueldoGravado / 30) * (Sueldos + ExcluidosAcum) - (oConcAnual("IMP1").AcumuladoMensual)
            End If


            If moConceptos("IMP1").Capturado = True Then
                moConceptos("IMP1").Total = moConceptos("IMP1").Cap1
            End If


            ' In this calculation CRED holds the subsidy, so SUBS stays at 0.
            moConceptos("SUBS").Total = 0.0

            'solo usaremos la porcion cuota fija, porque la multiplicacion por excedente siempre dara cero. Es decir el subsidio sobre
            'la parte gravada es igual a la cuota fija en todos los casos
            d21 = olTablaSUBS.CuotaFija

            If oTipoPeriodo.IsMesInicio Then
                'si es el primer mes, aqui se calcula el subsidio sobre la porcion gravada mensual.
                moConceptos("CRED").Total = (d21 / 30) * Sueldos
            Else
                'en meses que no son el inicial, la formula O14 - O15 - L38 - L39 aun no esta considerada, pero en caso de que se sume una persona
                'con sueldo pendientes, o cuando retorna de incapacidad, tendriamos que usar la formula anterior nominal para que el calculo
                'en meses previos sea igual al actual.
                moConceptos("CRED").Total = (d21 / 30) * (Sueldos + ExcluidosAcum) - (oConcAnual("CRED").AcumuladoMensual)
            End If

            'ajuste en credito : regla de recibos neg
            If moConceptos("CRED").Cap1 <> 0.0 Then
                moConceptos("CRED").Total = moConceptos("CRED").Cap1
            End If

            'calculo final
            Dim Impuesto As Double
            ' A positive net goes to 51 and a zero or negative net goes to 51A with its sign kept,
            ' so only one of the two is ever nonzero here.
            Impuesto = moConceptos.Item("IMP1").Total - moConceptos.Item("CRED").Total
            If Impuesto > 0 Then
                moConceptos.Item("51").Total = Impuesto
                moConceptos.Item("51A").Total = 0
            Else
                moConceptos.Item("51").Total = 0
                moConceptos.Item("51A").Total = Impuesto
            End If

            'el impuesto neto lo tratara en el siguiente codigo como POSITIVO

            'Regla de Recibos Manuales Negativos----------------------------------
            'Si tenia imp neg ---> reinicio todos los conceptos de impuesto
            '******************************************************************
            'llevamos a cabo el proceso para obtener un recibo manual negativo

            If oTipoPeriodo.IsMesFin And moConceptos.Item("PERC").Total > 0.0 Then 'quincenal y tiene percepciones
                Dim DiasMes As Integer
                Dim Acumulado As Double


                ' Calendar days of the month the period starts in, 28 to 31. This is the divisor
                ' for prorating the subsidy.
                DiasMes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(oTipoPeriodo.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(oTipoPeriodo.FechaInicial))
                Acumulado = 0
                Acumulado = Acumulado + moConceptos("DVIG").Total + moConceptos("SEPD").Total + moConceptos("DPEND").Total + moConceptos("DVAC").Total
                ' DINCAP may be stored negative, so its absolute value is subtracted. Absences and
                ' incapacity reduce the days the subsidy is prorated over.
                Acumulado = Acumulado - (moConceptos("DAUS").Total + (IIf(moConceptos.Item("DINCAP").Total < 0, moConceptos.Item("DINCAP").Total * -1, moConceptos.Item("DINCAP").Total)))

                Acumulado = Acumulado + oConcAnual("DVIG").AcumuladoMensual + oConcAnual("SEPD").AcumuladoMensual + oConcAnual("DPEND").AcumuladoMensual + oConcAnual("DVAC").AcumuladoMensual
                Acumulado = Acumulado - (oConcAnual("DAUS").AcumuladoMensual + (IIf(oConcAnual("DINCAP").AcumuladoMensual < 0, oConcAnual("DINCAP").AcumuladoMensual * -1, oConcAnual("DINCAP").AcumuladoMensual)))


                ' Only when refunds apply and IMP1 is negative: 800 takes the refund as a positive
                ' amount, and 51A becomes the subsidy prorated over the calendar days of the month
                ' and negated.
                If olTrabajador.Aplica_Dev_ISR And moConceptos.Item("IMP1").Total < 0.0 Then
                    moConceptos.Item("800").Total = moConceptos.Item("IMP1").Total * -1
                    moConceptos.Item("51").Total = 0.0
                    moConceptos.Item("51A").Total = (moConceptos.Item("CRED").Total / DiasMes) * Acumulado * -1
                    If moConceptos.Item("PERC").Total <= 0.0 Then 'no tiene percepciones
                        moConceptos.Item("IMP1").Total = 0.0
                        moConceptos.Item("CRED").Total = 0.0
                        moConceptos.Item("800").Total = 0.0
                    End If
                ElseIf Not olTrabajador.Aplica_Dev_ISR And moConceptos.Item("IMP1").Total < 0.0 Then
                    moConceptos.Item("IMP1").Total = 0.0
                    moConceptos.Item("CRED").Total = 0.0
                    moConceptos.Item("51").Total = 0.0
                    moConceptos.Item("51A").Total = 0.0
                End If
            End If

            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3. If all three are zero
            ' the last branch always matches, so a capture of zeros forces 51 to 0.
            If moConceptos.Item("51").Capturado Then
                If moConceptos.Item("51").Cap1 <> 0.0 Then
                    moConceptos.Item("51").Total = moConceptos.Item("51").Cap1
                ElseIf moConceptos.Item("51").Cap2 <> 0.0 Then
                    moConceptos.Item("51").Total = moConceptos.Item("51").Cap2
                ElseIf moConceptos.Item("51").Cap3 <> 0.0 Then
                    moConceptos.Item("51").Total = moConceptos.Item("51").Cap3
                ElseIf moConceptos.Item("51").Cap1 = 0.0 Then
                    moConceptos.Item("51").Total = moConceptos.Item("51").Cap1
                End If
            End If

            ' Same precedence for 51A: first nonzero capture wins, and all zeros force 0.
            If moConceptos.Item("51A").Capturado Then
                If moConceptos.Item("51A").Cap1 <> 0.0 Then
                    moConceptos.Item("51A").Total = moConceptos.Item("51A").Cap1
                ElseIf moConceptos.Item("51A").Cap2 <> 0.0 Then
                    moConceptos.Item("51A").Total = moConceptos.Item("51A").Cap2
                ElseIf moConceptos.Item("51A").Cap3 <> 0.0 Then
                    moConceptos.Item("51A").Total = moConceptos.Item("51A").Cap3
                ElseIf moConceptos.Item("51A").Cap1 = 0.0 Then
                    moConceptos.Item("51A").Total = moConceptos.Item("51A").Cap1
                End If
            End If

        Catch ex As Exception
            ' Errors are shown with the worker key and not rethrown. Concepts already written keep
            ' their values, and the function returns Nothing.
            MessageBox.Show("d_51_ISR_ (" + olTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projected variant. The base is current taxable pay times the periods left in the month plus
    ''' taxable pay already accumulated. The resulting tax and subsidy, net of amounts already
    ''' withheld, are spread evenly over those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ESTA FORMULA SUSTITUYE A LA ANTERIOR CUANDO LA "PROYECCION = true"
        'LO UNICO QUE HACE ESTA FORMULA ES HACER UNA PROYECCION DE LA SUMA DE LA BASE GRAVADA DE LOS MESES ANTERIORES
        'MAS LA PROYECCION DEL REST DE MESES, NO EXPLICA EL ISR NI EL IMPUESTO A DEVOLVER SI AMITE AJUSTAR LA CIFRA DESDE AQUI
        'TOMANDO EN CUENTA LA BASE PROYECTADA
        Try
            'PASO 1 DOTAR DE VARIABLES
            Dim olTrabajador As CLS_TRABAJADORc = mTRABAJADOR           'objeto POO trabajador
            Dim moConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS    'objeto POO conceptos
            Dim oTipoPeriodo As CLS_PERIODO = mPERIODO                  'objetto POO tipo de periodo
            Dim oANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES           'objeto POO acumulados anuales


            'Dal objeto POO CLS_CONCEPTO -> moConceptos("nnn") obtiene conceptos ya definidos
            'PASO 2 DETERMINAR SI LA POROYECCION DEBE HACERSE EN UNA NOMINA O EN DOS ---------
            'Por default se esta proyectando la vigente y las faltantes
            Dim MesesProyectar As Integer = oTipoPeriodo.SecuenciasMes - oTipoPeriodo.SecuenciaActual + 1
            ' For example, 4 periods in the month at sequence 2 gives 3 periods to project. The
            ' floor of 1 keeps the divisions below from hitting zero.
            If MesesProyectar <= 0 Then MesesProyectar = 1
            'existen dos opciones para ello:
            'o proyectamos la nomina vigente, mas sueldos pendientes y la base gravada de meses anteriores, O
            'que proyecte la nomina VIGENTE + meses anteriores + meses siguientes, y dejar en 0 los pendientes asi los tenga

            Dim SueldoGravado As Double
            Dim SdoTope As Double, tope As Double

            Dim IsptNomina As Double, IsptTotal As Double
            Dim SubsNomina As Double, SubsTotal As Double
            Dim Neto As Double, Impto As Double
            Dim d22 As Double, d23 As Double, d21 As Double   'tabla original del calculo isr mensual
            Dim oISR As CLS_TABLAS_IMPUESTOS
            Dim oSUB As CLS_TABLAS_IMPUESTOS
            Dim oSUBS As CLS_TABLAS_IMPUESTOS

            'en este proceso, lo siguiente es proyectar la una suma de las bases gravadas, menos subsidio, y que sea el mismo, dividido
            'CADA PARTE DE LA FORMULA LLEVA UN CONCEPTO IMPORTANTE, LAS BASES GRAVADAS, LOS SUBSIDIOS SOBRE BASE GRAVADA, EL SUBSIDIO AL EMPLEO,
            'SI EXISTE UNA PARTE EXENTA EN BASE GRAVADA HABRA QUE RESTARLA, O FINALMENTE SI YA EXISTE ALGUNA CANTIDAD GRAVADA EN EL MES, TAMBIEN HABRA QUE RESTARSELO

            'SECCION DE ISR
            '---cual es la base gravada? mes anterior + mes especial / numero de meses proximos  ---------------------------------
            If moConceptos.Item("PGR1").Capturado Then
                moConceptos.Item("PGR1").Total = moConceptos.Item("PGR1").Cap1
                SueldoGravado = moConceptos.Item("PGR1").Total
            Else
                ' For example, PGR1 5000 with 3 periods left and 5000 accumulated gives a 20000
                ' base. A captured PGR1 is taken as the whole base, without projection or
                ' accumulation.
                SueldoGravado = (moConceptos.Item("PGR1").Total * (MesesProyectar)) + oANUAL("PGR1").AcumuladoMensual
            End If

            '---buscar la tabla con el sueldo anterior mas el calculo (que se calcularia al sueldo x la secuencia)-------------

            IsptNomina = 0.0


            ' With no taxable pay this period, tax and subsidy are zeroed rather than projected.
            If moConceptos.Item("PGR1").Total > 0.0 Then
                oISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoGravado)
                oSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoGravado)
                oSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoGravado)

                If moConceptos("IMP1").Capturado Then
                    'si ya trae una captura el importe, respeto
                    moConceptos("IMP1").Total = moConceptos("IMP1").Cap1
                Else
                    'si no, realizo el calculo
                    SdoTope = oISR.LimiteInferior
                    d22 = oISR.CuotaFija
                    tope = oISR.Excedente / 100

                    d22 = (SueldoGravado - SdoTope) * tope + d22
                    moConceptos("IMP1").Total = d22 - (oANUAL("IMP1").AcumuladoMensual)
                End If

                'la suma del acumulado menos el actual debe ser el impuesto a devolver en esta nomina

                If moConceptos("CRED").Capturado Then
                    'si ya trae importe capturado, respeto
                    moConceptos("CRED").Total = moConceptos("CRED").Cap1
                Else
                    'si no, calculo
                    d21 = oSUBS.CuotaFija()
                    ' The subsidy table's fixed quota less the subsidy already credited this
                    ' month.
                    moConceptos("CRED").Total = d21 - (oANUAL("CRED").AcumuladoMensual)
                End If

                'como este calculo se lleva sobre la base de un sueldo que merece MESES, debemos dividir el 51 resultante
                'entre los meses restantes
                moConceptos("IMP1").Total = moConceptos("IMP1").Total / MesesProyectar
                moConceptos("CRED").Total = moConceptos("CRED").Total / MesesProyectar
            Else
                moConceptos("IMP1").Total = 0.0
                moConceptos("CRED").Total = 0.0
                moConceptos("SUBS").Total = 0.0
            End If


            'SECCION DE SUBSIDIO SOBRE BASE GRAVADA  ---------------------------------------------------------------------------
            'Desde un inicio sera posible llevar un iSR menos Subsidio de Base Gravada?, sengun el video, SI.

            Impto = moConceptos.Item("IMP1").Total - moConceptos.Item("CRED").Total

            ' A net of exactly zero writes neither 51 nor 51A, so both keep their earlier values.
            If Impto > 0.0 Then
                moConceptos.Item("51").Total = Impto
                moConceptos.Item("51A").Total = 0
            ElseIf Impto < 0.0 Then
                moConceptos.Item("51").Total = 0
                moConceptos.Item("51A").Total = Impto
            End If

            '#####AJUSTE DE RECIBOS NEGATIVOS  ####################################
            'CUANDO HAYAN VALORES CAPTURADOS, NO IMPORTA EL CALCULO ANTERIOR
            'SE RESPETA LO CAPTURADO Y LA OTRA PARTE A CERO

            If moConceptos.Item("51").Capturado Then
                moConceptos.Item("51").Total = moConceptos.Item("51").Cap1
                moConceptos.Item("51A").Total = 0
            End If

            ' Checked after 51, so when both are captured 51A wins and 51 ends at 0.
            If moConceptos.Item("51A").Capturado Then
                moConceptos.Item("51A").Total = moConceptos.Item("51A").Cap1
                moConceptos.Item("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        'ESTA FORMULA SUSTITUYE A LA ANTERIOR CUANDO LA "PROYECCION = true"
        'LO UNICO QUE HACE ESTA FORMULA ES HACER UNA PROYECCION DE LA SUMA DE LA BASE GRAVADA DE LOS MESES ANTERIORES
        'MAS LA PROYECCION DEL REST DE MESES, NO EXPLICA EL ISR NI EL IMPUESTO A DEVOLVER SI AMITE AJUSTAR LA CIFRA DESDE AQUI
        'TOMANDO EN CUENTA LA BASE PROYECTADA
        Try

            ' All work is delegated. Errors are shown without the worker key and not rethrown.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTA FORMULA SUSTITUYE A LA ANTERIOR CUANDO LA "PROYECCION = true"
        'LO UNICO QUE HACE ESTA FORMULA ES HACER UNA PROYECCION DE LA SUMA DE LA BASE GRAVADA DE LOS MESES ANTERIORES
        'MAS LA PROYECCION DEL REST DE MESES, NO EXPLICA EL ISR NI EL IMPUESTO A DEVOLVER SI AMITE AJUSTAR LA CIFRA DESDE AQUI
        'TOMANDO EN CUENTA LA BASE PROYECTADA
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                ' Only a captured amount is applied and no tax is computed. An uncaptured total
                ' keeps whatever value it already had.
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1

                ' Exento and Gravado are always cleared, so this concept adds nothing to taxable
                ' or exempt bases.
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function


    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With



        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Tax on annual items under Reglamento 86. The monthly salary is SueldoDiario * 30. Each item
    ''' is annualized to a 30-day slice, and the extra tax that slice adds over the salary alone
    ''' gives a marginal rate, which is applied to the whole item.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer
            Dim BasePercepcionDiaria As Double, TotalBase As Double, BasePercepcionDiasTrab As Double, BaseISRSueldo1 As Double, BaseISRDias As Double, BaseISRTotal As Double

            Dim Percepcion30 As Double, Ex30 As Double, BasPercepcion30 As Double, BasePercepcionDias30 As Double
            Dim Percepcion21 As Double, Ex21 As Double, BasPercepcion21 As Double, BasePercepcionDias21 As Double
            Dim Percepcion29 As Double, Ex29 As Double, BasPercepcion29 As Double, BasePercepcionDias29 As Double

            Dim Imp51X As Double, Imp51Y As Double, Imp51Z As Double

            Dim BaseISR As Double, ISR1 As Double, ISR2 As Double, ISR3 As Double, BaseISRSueldo As Double
            Dim DiasPagar As Integer
            Dim SueldoDiario As Double
            Dim ConISR As Double, ConIsrFin As Double
            Dim Factor As Double, Factor30 As Double, Factor21 As Double, Factor29 As Double
            Dim SueldoConcepto30 As Double, SueldoConcepto21 As Double, SueldoConcepto29 As Double
            Dim acumulado30 As Double, acumulado21 As Double, acumulado29 As Double
            Dim TablaIsr_1, TablaIsr_2 As CLS_IMPUESTOS
            TablaIsr_1 = New CLS_IMPUESTOS
            TablaIsr_2 = New CLS_IMPUESTOS
            Dim TablaIsr_3 As New CLS_IMPUESTOS

            DiasPagar = 30

            'BasesPercepcionesDiarias

            'calculo isr sin subsidio neto empleo
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasPagar
            TablaIsr_1.CalculoReglamento113SinSubsEmp_(SueldoDiario)

            If oCONCEPTOS("30").Reglamento = 86 Then


                ' A captured 51B skips computing concept 30 here, because the capture replaces 51B
                ' further down.
                If oCONCEPTOS("51B").Capturado Then
                    acumulado30 = oCONCEPTOS("51B").Cap1
                Else
                    SueldoConcepto30 = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total
                    ConISR = SueldoConcepto30 / 365 * DiasPagar

                    BaseISRTotal = SueldoDiario + ConISR
                    TablaIsr_2.CalculoReglamento113SinSubsEmp_(BaseISRTotal)

                    BaseISRDias = TablaIsr_2.ISPT - TablaIsr_1.ISPT

                    If ConISR <> 0.0 Then
                        Factor30 = BaseISRDias / ConISR
                        ' For example, taxable 7300 gives a slice of 7300 / 365 * 30 = 600. If the
                        ' tax rises by 120, the factor is 0.2 and the tax on the item is 1460.
                        acumulado30 = SueldoConcepto30 * Factor30
                    Else
                        acumulado30 = 0.0
                    End If


                    ' A nonzero capture on 890Z or 590Z removes concept 30's share of 51B.
                    If (oCONCEPTOS("890Z").Capturado Or oCONCEPTOS("590Z").Capturado) And (oCONCEPTOS("890Z").Cap1 <> 0.0 Or oCONCEPTOS("590Z").Cap1 <> 0.0) Then
                        acumulado30 = 0.0
                    End If
                End If
            Else
                acumulado30 = 0.0
            End If

            'CONCEPTO 21

            If oCONCEPTOS("21").Reglamento = 86 Then
                SueldoConcepto21 = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
                ConISR = SueldoConcepto21 / 365 * DiasPagar

                BaseISRTotal = SueldoDiario + ConISR
                TablaIsr_3.CalculoReglamento113SinSubsEmp_(BaseISRTotal)

                BaseISRDias = TablaIsr_3.ISPT - TablaIsr_1.ISPT

                If ConISR <> 0.0 Then
                    Factor21 = BaseISRDias / ConISR
                    acumulado21 = SueldoConcepto21 * Factor21
                Else
                    acumulado21 = 0.0
                End If

            Else
                acumulado21 = 0.0
            End If

            'CONCEPTO 29

            If oCONCEPTOS("29").Reglamento = 86 Then
                ' Unlike 30 and 21, concept 29 subtracts no exempt part.
                SueldoConcepto29 = oCONCEPTOS("29").Total
                ConISR = SueldoConcepto29 / 365 * DiasPagar

                BaseISRTotal = SueldoDiario + ConISR
                ' TablaIsr_3 is shared with concept 21. It is recalculated here before its ISPT is
                ' read, so the two results do not mix.
                TablaIsr_3.CalculoReglamento113SinSubsEmp_(BaseISRTotal)

                BaseISRDias = TablaIsr_3.ISPT - TablaIsr_1.ISPT

                If ConISR <> 0.0 Then
                    Factor29 = BaseISRDias / ConISR
                    acumulado29 = SueldoConcepto29 * Factor29
                Else
                    acumulado29 = 0.0
                End If
            Else
                acumulado29 = 0.0
            End If

            'OBTENEMOS EL 51B
            With oCONCEPTOS
                'SIEMPRE Y CUANDO NO VENGA CAPTURADO
                If oCONCEPTOS("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = acumulado30 + acumulado21 + acumulado29


                    ' Negative totals are floored at 0.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

            End With

            ' Special periods not flagged IsEspecial2 carry only this tax, so the regular
            ' withholding concepts are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                oCONCEPTOS("51A").Total = 0
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("IMP1").Total = 0
                oCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim oConceptoAux As CLS_CONCEPTO

                'PASO 0 ELIMINAR CAPTURAS DE GRAVADOS YEXEMPTOS DEL PERIODOS PASADOS
                '*****************************************
                oConceptoAux = mCONCEPTOS("51D")
                ' A captured 51D moves to the adjustment concepts: a negative capture goes to 890Z
                ' as a positive amount, and a positive one goes to 590Z. Cap1 must be read before
                ' the capture is cleared.
                If oConceptoAux.Capturado Then
                    If oConceptoAux.Cap1 <> 0.0 Then
                        If oConceptoAux.Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = oConceptoAux.Cap1 * -1
                        ElseIf oConceptoAux.Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = oConceptoAux.Cap1
                        End If

                    End If

                    ' The capture is then wiped and Capturado set to False, so later steps and
                    ' runs do not apply it again.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
                '*********************************************************

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS_F52_YA_OK"
    ''' <summary>
    ''' Social security deduction 52, plus 52A as the sum of CuotaMF and CuotaGP. A captured 52
    ''' replaces the calculation.
    ''' </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim SalMinimo As Double
            Dim oConceptoAux As CLS_CONCEPTO


            '****************
            Dim moConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTipoPeriodo As CLS_PERIODO
            Dim olTrabajador As CLS_TRABAJADORc
            Dim oConcAnua As CLS_COLLECTION_CONCEPTOS
            moConceptos = mCONCEPTOS
            oTipoPeriodo = mPERIODO
            olTrabajador = mTRABAJADOR
            oConcAnua = mANUALES

            'VARIABLES NOMINA MENSUAL
            Dim Salario As Double      '----
            Dim A As Integer 'columnage
            Dim B As Integer 'fecha de corte
            Dim C As Double  'columngeo
            Dim ExcedeUMA As Double
            Dim CuotaMMujer As Double
            Dim CuotaGP As Double
            Dim CuotaME As Double
            Dim PrimasPeligrosidad As Double
            Dim Guarderia As Double, dbCotiza As Double
            Dim RiesgoTrabajo As Double, PRTAnual As Double
            Dim Invalidez As Double, PIVAnual As Double
            Dim CuotaCV As Double
            Dim CuotaRCV As Double
            Dim Acumulado As Double
            Dim SdoTope As Double, tope As Double
            Dim AP As Double
            Dim CuotaMF As Double, ExcMF As Double, Topada As Double
            Dim PIVST As Double, APST As Double
            Dim TasaUMA As Double ' o minimal df

            Dim pdt As Double, crpt As Double, pvt As Double, ivt As Double, cvt As Double
            Dim pdst As Double, crpst As Double, pvst As Double, ivst As Integer, cvst As Integer

            Dim DiasCotizados_IMSSEstados As Integer
            Dim DiasCotizados_IMSSEstados_Aus As Integer
            Dim DiasCotizados_Cesantia As Integer
            Dim DiasCotizados_CesantiaAus As Integer
            Dim DiasCotizados_Riesgo As Integer
            Dim DiasCotizados_Invalidez As Integer
            Dim DiasCotizados_CuotaMF As Integer
            Dim DiasCotizados_CuotaGP As Integer

            ' AplicaUma "SI" bases the contribution limits on the UMA. Anything else bases them on
            ' the DF minimum wage.
            SalMinimo = IIf(moConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SueldoVariable As Double
            Dim SueldoFijo As Double
            Dim TopeUma As Double
            Dim IMSSTrabajador As Double, IMSSEmpresa As Double, RamoTrabajo As Double


            TopeUma = IIf(moConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim diasmes As Integer
            diasmes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))

            Dim DiasAcumAus As Integer
            ' Absences accumulated this month, net of incapacity, DIASM and DIAST days.
            DiasAcumAus = CInt(oConcAnua("DAUS").AcumuladoMensual)
            DiasAcumAus = CInt(DiasAcumAus - (oConcAnua("DINCAP").AcumuladoMensual + oConcAnua("DIASM").AcumuladoMensual + oConcAnua("DIAST").AcumuladoMensual))

            ' Only accumulated absences beyond the first 7 count. For example, 10 days count as 3,
            ' and 6 days count as 0.
            If DiasAcumAus < 7 Then
                DiasAcumAus = 0
            Else
                DiasAcumAus = DiasAcumAus - 7
            End If

            'DIAS cotizados en nomina para 52
            DiasCotizados_IMSSEstados_Aus = CInt(moConceptos("DAUS").Total)
            DiasCotizados_IMSSEstados_Aus = CInt(DiasCotizados_IMSSEstados_Aus - (moConceptos("DINCAP").Total + moConceptos("DIASM").Total + moConceptos("DIAST").Total))

            DiasCotizados_CesantiaAus = DiasAcumAus + DiasCotizados_IMSSEstados_Aus

            If DiasCotizados_CesantiaAus < 0 Then DiasCotizados_CesantiaAus = 0

            'DIAS cotizados en nomina para 52
            DiasCotizados_IMSSEstados = CInt(moConceptos("DVIG").Total + moConceptos("DPEND").Total + moConceptos("DVAC").Total + moConceptos("SEPD").Total)
            Dim df As Integer
            df = 0
            ' In 31-day months a qualifying second period pays an extra day that has no day
            ' concept. One day is added so contributions cover it.
            If diasmes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And olTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                'si el mes es de 31 dias, y es categoria confianza, la segunda quincena hay un pago extra, que no tiene dia
                df = 1
            End If
            oConceptoAux = mCONCEPTOS("52")
            DiasCotizados_IMSSEstados = DiasCotizados_IMSSEstados + df

            'calculamos cunatos dias son, para lso conceptos 53, 53B y 53C, que se calculan con los dias cotizados, pero
            'su base se obtiene del rpt del iMSS. estamos es cobre aun
            DiasCotizados_Cesantia = CInt(DiasCotizados_IMSSEstados - (moConceptos("DINCAP").Total + moConceptos("DIASM").Total + moConceptos("DIAST").Total))
            DiasCotizados_Riesgo = CInt(DiasCotizados_IMSSEstados - (moConceptos("DINCAP").Total + moConceptos("DIASM").Total + moConceptos("DIAST").Total))
            DiasCotizados_Invalidez = CInt(DiasCotizados_IMSSEstados - (moConceptos("DINCAP").Total + moConceptos("DIASM").Total + moConceptos("DIAST").Total))
            ' CuotaMF and CuotaGP also drop this period's absent days. The other branches only
            ' drop incapacity, DIASM and DIAST days.
            DiasCotizados_CuotaMF = CInt(DiasCotizados_IMSSEstados - DiasCotizados_IMSSEstados_Aus - (moConceptos("DINCAP").Total + moConceptos("DIASM").Total + moConceptos("DIAST").Total))
            DiasCotizados_CuotaGP = CInt(DiasCotizados_IMSSEstados - DiasCotizados_IMSSEstados_Aus - (moConceptos("DINCAP").Total + moConceptos("DIASM").Total + moConceptos("DIAST").Total))

            ' Negative day counts are floored at 0, so no contribution goes negative from days
            ' alone.
            DiasCotizados_Cesantia = IIf(DiasCotizados_Cesantia < 0, 0, DiasCotizados_Cesantia)
            DiasCotizados_Riesgo = IIf(DiasCotizados_Riesgo < 0, 0, DiasCotizados_Riesgo)
            DiasCotizados_Invalidez = IIf(DiasCotizados_Invalidez < 0, 0, DiasCotizados_Invalidez)
            DiasCotizados_CuotaMF = IIf(DiasCotizados_CuotaMF < 0, 0, DiasCotizados_CuotaMF)
            DiasCotizados_CuotaGP = IIf(DiasCotizados_CuotaGP < 0, 0, DiasCotizados_CuotaGP)


            If oConceptoAux.Capturado Then
                oConceptoAux.Total = oConceptoAux.Cap1
            Else
                'calculo
                If olTrabajador.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    moConceptos.Item("52").Total = 0.0
                Else

                    'BASE SOBRE LO VARIABLE, SE CONSIDERA COMO SUELDO FIJO AL P.V
                    SueldoVariable = (moConceptos.Item("DVAC").Total * moConceptos.Item("21").Total + moConceptos.Item("30").Total) / 365

                    'BASE SOBRE LO FIJO, AQUI SE OCNSIDERA LO NORMAL DEL PAGO VARIABLE Y SE CALCULA SOBRE ESTO, LA SUMA NO DEBE SER MENOR AL SUELDO INTEGRADO
                    SueldoFijo = (moConceptos.Item("10").Total + moConceptos.Item("19").Total + moConceptos.Item("18").Total + moConceptos.Item("17").Total + moConceptos.Item("45").Total) / DiasCotizados_IMSSEstados

                    Salario = olTrabajador.SueldoIntegrado

                    Dim oRows() As DataRow
                    'obtenemos los porcentajes de empresa y trabajador imss
                    oRows = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    If oRows.Length > 0 Then
                        With oRows(0)
                            pdt = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                            crpt = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                            pvt = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                            ivt = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                            cvt = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)

                            cvst = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                            ivst = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                        End With
                    End If
                    'AP = VALOR RECUADRO AMARILLO   
                    AP = (Salario - (SalMinimo * 3)) * (pdt / 100) * DiasCotizados_Cesantia
                    If AP < 0 Then AP = 0
                    RiesgoTrabajo = Salario * (crpt / 100) * DiasCotizados_Riesgo
                    Invalidez = Salario * (pvt / 100) * DiasCotizados_Invalidez

                    ' The base is capped at ivst times SalMinimo. Salaries under the cap use the
                    ' integrated salary itself.
                    If olTrabajador.SueldoIntegrado >= ivst * SalMinimo Then
                        CuotaMF = SalMinimo * ivst * (ivt / 100) * DiasCotizados_CuotaMF
                    Else
                        CuotaMF = olTrabajador.SueldoIntegrado * (ivt / 100) * DiasCotizados_CuotaMF
                    End If

                    ' The base is capped at cvst times SalMinimo, the same way as CuotaMF.
                    If olTrabajador.SueldoIntegrado >= cvst * SalMinimo Then
                        CuotaGP = SalMinimo * cvst * (cvt / 100) * DiasCotizados_CuotaGP
                    Else
                        CuotaGP = olTrabajador.SueldoIntegrado * (cvt / 100) * DiasCotizados_CuotaGP
                    End If

                    'AP si es negativo lo topo a cero
                    If AP < 0 Then AP = 0

                    moConceptos.Item("52").Total = AP + RiesgoTrabajo + Invalidez + CuotaMF + CuotaGP
                    moConceptos.Item("52A").Total = CuotaMF + CuotaGP

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'DENOMINACION(S) DEL(los) CONCEPTO(s):
            'INCISO C) CUOTA(s) EXTRAORDINARIAS DE CALIFICACION, SON TODAS MENORES A 2 UMAS, POR EXCEPCION LAS DE AGENTES, Y EN LAS QUINCENAS 11 A 24 DEBEN DE SUMARSE Y SER MENORES A 5 UMAS
            'R.P.
            'EQUIVALENCIA:     N/A
            'DENTRO DEL CFDI:  52000 - OtrasPercepciones
            '                  52029 - CuotasSindicalesPagadasPorElTrabajador 
            'LO DESCRITO EN EL CFISL: SE ENUMERAN LAS POSIBLES DEDUCCIONES, TAMBIEN SE HABLA DE CUOTAS PAGADAS AL INFONAVIT, AFORE, ETC.
            'LO DESCRITO EN EL CFDI: No existe codigo deduccion CUOTAS SINDICALES PAGADAS POR EL TRABAJADOR 
            With mCONCEPTOS

                ' No calculation: a capture is applied and both bases are cleared.
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTipoPeriodo As CLS_PERIODO = mPERIODO
            'obtiene saldo disponible 
            With oConceptos
                ' Savings deduction. A capture sets 54 and 54A to Cap1 and copies no balance.
                If .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else
                    If .Item("54").Capturado Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    Else
                        ' Otherwise both mirror concept 42. A balance is copied only when mSALDOS
                        ' holds an entry for the concept.
                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total
                        If mSALDOS("54") IsNot Nothing Then .Item("54").Saldo = mSALDOS.Item("54").Saldo
                        If mSALDOS("54A") IsNot Nothing Then .Item("54A").Saldo = mSALDOS.Item("54A").Saldo
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
#End Region


End Class
