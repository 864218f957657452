' Computes one worker's payroll concepts for one period. These are food vouchers and their
' complement, an incapacity subsidy, captured adjustments, a PTU tax figure under rule 86, and the
' tax withheld, either projected or from a table. Every method reads and writes entries of the
' concept collection, keyed by strings such as "45", "PGR1", "PSGR", "IMP1", "CRED", "51" and
' "51A". They also use monthly accumulated values from the second collection and global parameters
' from gPARAMS02. Several methods add amounts into the PGR1 or PSGR aggregates. The tax methods
' read those aggregates, so an amount is included only if its method ran before them. Any
' exception is caught and shown in a message box, and whatever was written before the failure
' stays in the collection.
Imports System.Data.SqlClient
Imports Minetra.AccesoLogica
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


#Region " >>> Metodos Del Formulario "

#Region "CONCEPTOS"

    ''' <summary>
    ''' Returns no value. It writes concept 45's total and exempt part, copies the exempt part to 49
    ''' and EX49, and adds the taxable remainder to PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oManuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Chooses the daily base for the cap on the computed monthly amount: UMA_Diario when
            ' AplicaUma is the string "SI", otherwise SalarioMinimoDf. The cap is 30 times this
            ' base.
            Dim mUMA As Double = IIf(oCalculos.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exempt limit uses its own base, chosen by the Exento_UMA flag. It can therefore
            ' differ from the cap base above.
            Dim mUMA_Exento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mMontoMesUMA As Double
            Dim mMontoMesCalendarioInicial As Double

            mMontoMesUMA = mUMA * 30
            ' The exempt limit is 30 days of base, reduced by what EX49 already accumulated this
            ' month and floored at zero. Example: base 100 gives 3000, and 1200 accumulated leaves
            ' 1800. With 3500 accumulated the limit becomes 0, so nothing further is exempt.
            mMontoMesCalendarioInicial = mUMA_Exento * 30

            'Checa si ya se paso del limite de otro tipo de exencion
            mMontoMesCalendarioInicial -= mANUALES.Item("EX49").AcumuladoMensual
            'Id_Concepto = 49
            mMontoMesCalendarioInicial = IIf(mMontoMesCalendarioInicial <= 0, 0, mMontoMesCalendarioInicial)

            ' Stays 0 unless a branch below sets it. When concept 45 is not captured and the
            ' period category does not start with "S", the whole write block after the With is
            ' skipped.
            Dim mCantidadTotal As Double

            Dim mTotalVales As Double
            Dim mDiasPorSemana As Double
            Dim mAplicaParaSinCompensacion As Double

            'Se Sigue Asignando, porque mas adelante de estos dos se alimenta concepto 49
            With oCalculos.Item("45")
                ' A captured Cap1 is taken as the full amount, and the exempt part is the smaller
                ' of Cap1 and the remaining exempt limit.
                If .Capturado Then
                    mCantidadTotal = .Cap1

                    If mCantidadTotal > mMontoMesCalendarioInicial Then
                        mTotalVales = mMontoMesCalendarioInicial
                    Else
                        mTotalVales = mCantidadTotal
                    End If

                Else
                    mTotalVales = 0

                    ' Only periods whose Categoria starts with "S" get an automatic amount. The
                    ' worker's CategoriaFactor "S" picks ValesDespensaSc, and any other value
                    ' picks ValesDespensaCc.
                    If Mid(oPeriodo.Categoria, 1, 1) = "S" Then
                        'Sin Compensacion
                        mDiasPorSemana = IIf(oTrabajador.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc)
                        ' Turns the monthly parameter into a 7-day amount. Example: 900 / 30 * 7 =
                        ' 210.
                        mCantidadTotal = (mDiasPorSemana / 30) * 7 'Asignacion a 7 dias

                        ' Caps the weekly amount at 30 days of the cap base.
                        If mCantidadTotal > mMontoMesUMA Then
                            mCantidadTotal = mMontoMesUMA
                        End If

                        ' The exempt part is the weekly amount, limited to what remains of the
                        ' monthly exempt limit.
                        If mCantidadTotal > mMontoMesCalendarioInicial Then
                            mTotalVales = mMontoMesCalendarioInicial
                        Else
                            mTotalVales = mCantidadTotal
                        End If

                        ' At month end, the month's accumulated 45 plus the 45 total held on entry
                        ' is compared with the exempt limit, and any excess is added to PSGR. This
                        ' reads Total before it is overwritten below, so it uses the value present
                        ' when the method starts.
                        If oPeriodo.IsMesFin Then
                            mAplicaParaSinCompensacion = oManuales.Item("45").AcumuladoMensual + oCalculos.Item("45").Total
                            If mAplicaParaSinCompensacion > mMontoMesCalendarioInicial Then
                                oCalculos.Item("PSGR").Total += mAplicaParaSinCompensacion - mMontoMesCalendarioInicial
                            End If
                        End If

                    End If
                End If


            End With


            ' Writes results only for a positive amount. A zero or negative capture leaves 45, 49,
            ' EX49 and PSGR untouched.
            If mCantidadTotal > 0 Then
                '.Total (asignado arriba)
                oCalculos.Item("45").Total = mCantidadTotal
                'Todos los pesos de exencion se van Exentos
                'Existe concepto /49
                oCalculos.Item("45").Exento = mTotalVales
                ' Concepts 49 and EX49 receive the same exempt amount. EX49's monthly accumulation
                ' is what reduces the exempt limit on later periods.
                oCalculos.Item("49").Total = mTotalVales
                'Existe concepto EX49
                oCalculos.Item("EX49").Total = mTotalVales


                ' Only the non-exempt part goes into PSGR. Example: total 210, exempt 150 adds 60.
                ' At month end PSGR may also have received the excess from the block above.
                oCalculos.Item("PSGR").Total += (oCalculos.Item("45").Total - oCalculos.Item("45").Exento)

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 45A as a daily rate times the period's paid days, entirely taxable. It
    ''' first asks the worker object to load its basic kardex.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            ' Reset first, so an uncaptured 45A always ends as zero, whatever value it held on
            ' entry.
            oCalculos.Item("45A").Total = 0
            oTrabajador.LoadKardexBasico()
            Dim mDiasCalendarioMes As Double
            Dim mMontoUMA As Double
            Dim mTotalPercepcionesDias As Double
            Dim mTotalPercepcionesDiasACUM As Double
            Dim mTotalPercepcionesGeneral As Double
            Dim mUMA_Exento As Double

            mDiasCalendarioMes = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            ' Paid days for this period are the sum of the DNOM, DIASO and DPEND totals.
            mTotalPercepcionesDias = oCalculos.Item("DNOM").Total + _
                                     oCalculos.Item("DIASO").Total + _
                                     oCalculos.Item("DPEND").Total

            mTotalPercepcionesDiasACUM = oManuales.Item("DNOM").AcumuladoMensual + _
                                         oManuales.Item("DIASO").AcumuladoMensual + _
                                         oManuales.Item("DPEND").AcumuladoMensual
            'Siempre y cuando es mes de pago

            mTotalPercepcionesGeneral = mTotalPercepcionesDias + mTotalPercepcionesDiasACUM
            mUMA_Exento = IIf(oCalculos.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mMontoUMA = mUMA_Exento * mTotalPercepcionesDias

            With oCalculos.Item("45A")
                ' Only a capture produces an amount: Cap1 is read as a 30-day figure and scaled to
                ' the current paid days. Example: Cap1 3000 over 15 days gives 1500. Both category
                ' branches use the same formula.
                If .Capturado Then

                    If oTrabajador.CategoriaFactor.Trim = "C" Then
                        .Total = (.Cap1 / 30) * mTotalPercepcionesDias
                    Else
                        .Total = (.Cap1 / 30) * mTotalPercepcionesDias
                    End If


                End If
                ' 45A is never exempt, so its taxable part always equals its total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 46 from its captures and classifies it as taxable or exempt by the global
    ''' Subsidio_Incap switch. Nothing is done when the switch is 0.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            ' The first non-zero capture wins. Cap1 is days paid at 40% of SueldoDiario, Cap2 is
            ' days paid at the full SueldoDiario, and Cap3 is a fixed amount. Example:
            ' SueldoDiario 500 and Cap1 3 gives 600. If all captures are zero, Total keeps its
            ' entry value.
            If gPARAMS02.Subsidio_Incap <> 0 Then

                'Se Calcula 46 = 0.4 * Sueldo Diario * Capturas del Concepto /46
                If oCalculos.Item("46").Cap1 <> 0 Then
                    oCalculos.Item("46").Total = oTrabajador.SueldoDiario * 0.4 * oCalculos.Item("46").Cap1
                ElseIf oCalculos.Item("46").Cap2 <> 0 Then
                    'Se Calcula 46 = Sueldo Diario * Capturas del Concepto /46
                    oCalculos.Item("46").Total = oTrabajador.SueldoDiario * oCalculos.Item("46").Cap2
                ElseIf oCalculos.Item("46").Cap3 <> 0 Then
                    'Capturas se asignan, no se calcula
                    oCalculos.Item("46").Total = oCalculos.Item("46").Cap3
                End If


                ' Switch value 1 makes the whole total taxable and 2 makes it exempt. Any other
                ' non-zero value leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    'Si es gravado
                    oCalculos.Item("46").Exento = 0
                    oCalculos.Item("46").Gravado = oCalculos.Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    'Si es exento
                    oCalculos.Item("46").Exento = oCalculos.Item("46").Total
                    oCalculos.Item("46").Gravado = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 50 from its first non-zero capture and adds it to PGR1 as fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With oCalculos


                ' If no capture is non-zero, Total keeps its entry value, and that value is still
                ' added to PGR1 below.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' The addition is cumulative, so each call within one calculation adds the amount
                ' to PGR1 again.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 50, applied to 56B: first non-zero capture, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With oCalculos

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If



                ' Accumulates into PGR1 on every call, like concept 50.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 890Z simply takes Cap1 as its total. It sets no exempt or taxable split and adds
    ''' nothing to an aggregate.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With oCalculos

                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as 890Z, for the deduction concept 590Z.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With oCalculos

                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Impuestos"

    ''' <summary>
    ''' Computes 51B, the extra tax attributed to concepts 08A, 31 and 31A when their Reglamento is
    ''' 86. A captured 51B takes Cap1 instead.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCalculos As CLS_COLLECTION_CONCEPTOS
        Dim mSueldoMes As Double
        Dim mPTUConcepto As Double
        Dim mPTUMensual As Double
        Dim mSueldoMasPTU As Double
        Dim mIncrementoDeISPT As Double
        Dim mCocienteISPT_PTU As Double
        Dim mPTU As Double
        Dim mPTUEX49 As Double

        ' oISPTsp10 holds the tax on the monthly salary alone and is computed once. oISPTcp10 is
        ' recomputed for each concept as salary plus that concept's monthly share.
        Dim oISPTsp10 As New CLS_IMPUESTOS
        Dim oISPTcp10 As New CLS_IMPUESTOS
        Dim oISPT_ As New CLS_IMPUESTOS

        Try

            oCalculos = mCONCEPTOS

            Dim mDiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'Se Obtiene el sueldo, que es el sueldo mensualizado
            mSueldoMes = mTRABAJADOR.SueldoDiario * 30

            ' The monthly salary is SueldoDiario times 30, whatever the real number of days in the
            ' month.
            mPTU = 0
            mPTUEX49 = 0

            'Se Obtiene el ISPT que resulta del sueldo mensualizado, es decir, el ISPT normal de los sueldos
            oISPTsp10.CalculoReglamento113SinSubsEmp_(mSueldoMes)

            'Sueldo mas PTU
            'Se obtiene la PTU, sino esta lleno, igual sale bien
            If oCalculos.Item("51B").Capturado Then
                oCalculos.Item("51B").Total = oCalculos.Item("51B").Cap1
            Else
                'Se hace Calculo si no esta Capturado el Concepto 51B

                If oCalculos.Item("08A").Reglamento = 86 Then
                    ' Each concept follows the same steps. Its yearly amount becomes a monthly
                    ' share (amount / 365 * 30.4), the tax increase this share causes is divided
                    ' by the share, and that rate is applied to the full amount. Example: 3650
                    ' gives 304. If the tax rises by 30.4, the rate is 0.1 and the result is 365.
                    mPTUConcepto = oCalculos.Item("08A").Total
                    'De 30.4 entre la suma de los 365 días
                    mPTUMensual = mPTUConcepto / 365 * 30.4
                    mSueldoMasPTU = mSueldoMes + mPTUMensual
                    oISPTcp10.CalculoReglamento113SinSubsEmp_(mSueldoMasPTU)
                    mIncrementoDeISPT = oISPTcp10.ISPT - oISPTsp10.ISPT
                    ' Guards the division. A zero monthly share contributes nothing.
                    If mPTUMensual <> 0 Then
                        'Se Calcula un cociente, que al multiplicarse a la PTU, da el aumento de ISPT
                        mCocienteISPT_PTU = mIncrementoDeISPT / mPTUMensual
                        mPTUEX49 = mPTUConcepto * mCocienteISPT_PTU
                    Else
                        mPTUEX49 = 0
                    End If
                Else
                    mPTUEX49 = 0
                End If

                If oCalculos.Item("31").Reglamento = 86 Then
                    ' For concept 31, only the part not covered by EX31 is taxed.
                    mPTUConcepto = oCalculos.Item("31").Total - oCalculos.Item("EX31").Total
                    mPTUMensual = mPTUConcepto / 365 * 30.4
                    mSueldoMasPTU = mSueldoMes + mPTUMensual
                    oISPTcp10.CalculoReglamento113SinSubsEmp_(mSueldoMasPTU)
                    mIncrementoDeISPT = oISPTcp10.ISPT - oISPTsp10.ISPT
                    If mPTUMensual <> 0 Then
                        mCocienteISPT_PTU = mIncrementoDeISPT / mPTUMensual
                        mPTU += mPTUConcepto * mCocienteISPT_PTU
                    Else
                        mPTU += 0
                    End If
                Else
                    mPTU += 0
                End If

                If oCalculos.Item("31A").Reglamento = 86 Then
                    mPTUConcepto = oCalculos.Item("31A").Total
                    mPTUMensual = mPTUConcepto / 365 * 30.4
                    mSueldoMasPTU = mSueldoMes + mPTUMensual
                    oISPTcp10.CalculoReglamento113SinSubsEmp_(mSueldoMasPTU)
                    mIncrementoDeISPT = oISPTcp10.ISPT - oISPTsp10.ISPT
                    If mPTUMensual <> 0 Then
                        mCocienteISPT_PTU = mIncrementoDeISPT / mPTUMensual
                        mPTU += mPTUConcepto * mCocienteISPT_PTU
                    Else
                        mPTU += 0
                    End If
                Else
                    mPTU += 0
                End If

                ' 08A's share is kept in mPTUEX49 and the others in mPTU, and 51B is their sum.
                oCalculos.Item("51B").Total = mPTU + mPTUEX49
                ' A negative result is floored at zero.
                If oCalculos.Item("51B").Total < 0 Then
                    oCalculos.Item("51B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable entry point that delegates the whole tax calculation to
    ''' CalculaISRNominaSegunTabla and only adds error reporting.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes IMP1 from tax table 113 and CRED from table 115, then sets 51 (tax owed) or 51A
    ''' (negative balance) from their difference. At month end it uses real accumulated figures;
    ''' otherwise it projects to DiasProyecta days.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oCalculos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim mManuales As CLS_COLLECTION_CONCEPTOS

        Dim mLimiteInferior, mCuotaFija, mExcedente, mISPT_PropuestoPuro As Double

        Try

            oTrabajador = mTRABAJADOR
            oCalculos = mCONCEPTOS
            oPeriodo = mPERIODO
            mManuales = mANUALES

            Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta
            Dim mDiasTotales As Double
            Dim mTotalDiasCalculo As Double
            Dim mDiasACUMuladodelPeriodo As Double

            Dim mPercepcionesFinal As Double
            Dim mISP_Tabla As Double
            Dim mDiferencia As Double

            'Se obtienen Días efectivo de los componentes para la prueba
            mDiasTotales = oCalculos.Item("DVIG").Total + _
                           oCalculos.Item("SEPD").Total + _
                           oCalculos.Item("DPEND").Total + _
                           oCalculos.Item("DVAC").Total + _
                           oCalculos.Item("DIASC").Total

            ' Current-period days are DVIG + SEPD + DPEND + DVAC + DIASC, minus the DAUS absences.
            mDiasTotales -= oCalculos.Item("DAUS").Total 'dezplazamiento de ausentismos


            mDiasACUMuladodelPeriodo = mManuales.Item("DVIG").AcumuladoMensual + _
                                           mManuales.Item("SEPD").AcumuladoMensual + _
                                           mManuales.Item("DPEND").AcumuladoMensual + _
                                           mManuales.Item("DVAC").AcumuladoMensual + _
                                           mManuales.Item("DIASC").AcumuladoMensual
            ' The month's accumulated days use the same formula on AcumuladoMensual values.
            mDiasACUMuladodelPeriodo -= mManuales.Item("DAUS").AcumuladoMensual 'dezplazamiento de ausentismos


            ' Total days is the divisor that turns accumulated plus current income into a daily
            ' rate for the projection.
            mTotalDiasCalculo = mDiasTotales + mDiasACUMuladodelPeriodo

            'Obtencion de percepciones
            If oCalculos.Item("PGR1").Total + oCalculos.Item("PSGR").Total > 0 Then

                ' This branch runs only when current PGR1 + PSGR is positive. Otherwise IMP1, SUBS
                ' and CRED are zeroed below.
                If oPeriodo.IsMesFin Then
                    ' At month end the base is the actual sum of accumulated and current PGR1 and
                    ' PSGR. It becomes 0 when the current period has no days.
                    mPercepcionesFinal = IIf(mDiasTotales > 0, _
                                    mManuales.Item("PGR1").AcumuladoMensual + _
                                    oCalculos.Item("PGR1").Total + _
                                    mManuales.Item("PSGR").AcumuladoMensual + _
                                    oCalculos.Item("PSGR").Total _
                               , 0)

                Else
                    ' Y el 31 = (Percepciones acumuladas / Dias Calculo) * DiasProyecta
                    mPercepcionesFinal = IIf(mDiasTotales > 0, _
                                    (mManuales.Item("PGR1").AcumuladoMensual + _
                                    oCalculos.Item("PGR1").Total + _
                                    mManuales.Item("PSGR").AcumuladoMensual + _
                                    oCalculos.Item("PSGR").Total) / mTotalDiasCalculo * _
                                        mDiasProyecta _
                               , 0)

                End If




                ' En algunos casos ya viene con captura el calculo del ISPT
                If oCalculos.Item("PGR1").Cap1 <> 0 Then
                    ' The first non-zero PGR1 capture replaces both PGR1's total and the tax base,
                    ' bypassing the projection.
                    oCalculos.Item("PGR1").Total = oCalculos.Item("PGR1").Cap1
                    mPercepcionesFinal = oCalculos.Item("PGR1").Total
                ElseIf oCalculos.Item("PGR1").Cap2 <> 0 Then
                    oCalculos.Item("PGR1").Total = oCalculos.Item("PGR1").Cap2
                    mPercepcionesFinal = oCalculos.Item("PGR1").Total
                ElseIf oCalculos.Item("PGR1").Cap3 <> 0 Then
                    oCalculos.Item("PGR1").Total = oCalculos.Item("PGR1").Cap3
                    mPercepcionesFinal = oCalculos.Item("PGR1").Total
                End If

                ' Vuelve a leer la tabla con el 31 ya proyectado
                Dim oTabla113 As CLS_TABLAS_IMPUESTOS
                Dim oTabla114 As CLS_TABLAS_IMPUESTOS
                Dim oTabla115 As CLS_TABLAS_IMPUESTOS

                ' All three tables are looked up by the same base. Table 113 supplies the bracket
                ' for IMP1, and table 115's CuotaFija supplies CRED.
                oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcionesFinal)
                oTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionesFinal)
                oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcionesFinal)

                mLimiteInferior = oTabla113.LimiteInferior
                mCuotaFija = oTabla113.CuotaFija
                ' Excedente is a percentage, so it is divided by 100. The tax is (base -
                ' LimiteInferior) * rate + CuotaFija. Example: base 12000, limit 10000, rate 0.2,
                ' fixed 1000 gives 1400.
                mExcedente = oTabla113.Excedente / 100

                ' Recuperado el ISR del acumulado, para restarlo de la tabla proyectada y saber el ISPT del periodo
                ' Se saca el ISR Proyectado (puro) y se le restan los acumulados
                mISPT_PropuestoPuro = ((mPercepcionesFinal - mLimiteInferior) * mExcedente) + mCuotaFija

                ' At month end the tax already accumulated this month is subtracted. Otherwise the
                ' projected tax is scaled back to the current days. Example: 1400 / 30 * 15 = 700.
                If oPeriodo.IsMesFin Then
                    mISPT_PropuestoPuro = mISPT_PropuestoPuro - mManuales.Item("IMP1").AcumuladoMensual
                Else
                    mISPT_PropuestoPuro = mISPT_PropuestoPuro / mDiasProyecta * mDiasTotales
                End If


                oCalculos.Item("IMP1").Total = mISPT_PropuestoPuro
                ' A captured IMP1 overrides the computed amount.
                If oCalculos.Item("IMP1").Capturado Then
                    oCalculos.Item("IMP1").Total = oCalculos.Item("IMP1").Cap1
                End If
                oCalculos.Item("SUBS").Total = 0

                ' CRED starts from table 115's CuotaFija. At month end it is reduced by the
                ' accumulated CRED and prorated by the period's Dias. Otherwise it is prorated by
                ' DiasProyecta. Both cases multiply by the current days.
                mISP_Tabla = oTabla115.CuotaFija

                If oPeriodo.IsMesFin Then
                    mISP_Tabla = mISP_Tabla - mManuales.Item("CRED").AcumuladoMensual

                    ' Calculado sin proyectar
                    mISP_Tabla = mISP_Tabla / oPeriodo.Dias
                    mISP_Tabla = mISP_Tabla * mDiasTotales

                Else
                    mISP_Tabla = mISP_Tabla / mDiasProyecta
                    mISP_Tabla = mISP_Tabla * mDiasTotales
                End If

                oCalculos.Item("CRED").Total = mISP_Tabla
                ' A captured CRED overrides the computed amount.
                If oCalculos.Item("CRED").Capturado Then
                    'Si hay captura se toma el monto capturado
                    oCalculos.Item("CRED").Total = oCalculos.Item("CRED").Cap1
                End If

            Else
                oCalculos.Item("IMP1").Total = 0
                oCalculos.Item("SUBS").Total = 0
                oCalculos.Item("CRED").Total = 0
            End If


            'Todo lo demas es dado solo por diferencia

            mDiferencia = oCalculos.Item("IMP1").Total - oCalculos.Item("CRED").Total

            ' A positive difference becomes 51 and a negative one becomes 51A, which keeps its
            ' negative sign. A difference of exactly zero leaves both 51 and 51A unchanged.
            If mDiferencia > 0 Then
                oCalculos.Item("51").Total = mDiferencia
                oCalculos.Item("51A").Total = 0
            ElseIf mDiferencia < 0 Then
                oCalculos.Item("51").Total = 0
                oCalculos.Item("51A").Total = mDiferencia
            End If

            ' Month-end correction for a negative IMP1, applied only when PERC is positive.
            If oPeriodo.IsMesFin And oCalculos.Item("PERC").Total > 0 Then
                Dim mDiasCalendario As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
                Dim mDiasEfectivos As Double = 0

                ' Effective days are DVIG + SEPD + DPEND + DVAC minus DAUS and the absolute value
                ' of DINCAP, for both the current and accumulated values. DIASC is not included
                ' here.
                mDiasEfectivos += oCalculos.Item("DVIG").Total + _
                                  oCalculos.Item("SEPD").Total + _
                                  oCalculos.Item("DPEND").Total + _
                                  oCalculos.Item("DVAC").Total

                mDiasEfectivos -= (oCalculos.Item("DAUS").Total + _
                                   IIf(oCalculos.Item("DINCAP").Total < 0, oCalculos.Item("DINCAP").Total * -1, oCalculos.Item("DINCAP").Total))

                mDiasEfectivos += mManuales.Item("DVIG").AcumuladoMensual + _
                                  mManuales.Item("SEPD").AcumuladoMensual + _
                                  mManuales.Item("DPEND").AcumuladoMensual + _
                                  mManuales.Item("DVAC").AcumuladoMensual

                mDiasEfectivos -= (mManuales.Item("DAUS").AcumuladoMensual + _
                                  IIf(mManuales.Item("DINCAP").AcumuladoMensual < 0, (mManuales.Item("DINCAP").AcumuladoMensual * -1), mManuales.Item("DINCAP").AcumuladoMensual))


                ' For workers with Aplica_Dev_ISR, the negative tax is moved to concept 800 as a
                ' positive amount and 51 is cleared. 51A is then set to CRED prorated over
                ' effective calendar days and made negative. Example: CRED 300, 30 days, 15
                ' effective gives -150.
                If oTrabajador.Aplica_Dev_ISR And oCalculos.Item("IMP1").Total < 0 Then
                    ' Si tiene ISPT negativo, lo pasa a Concepto /800 (ISPT SALDO A FAVOR) y los demás en 0
                    oCalculos.Item("800").Total = (oCalculos.Item("IMP1").Total * -1)
                    oCalculos.Item("51").Total = 0
                    oCalculos.Item("51A").Total = ((oCalculos.Item("CRED").Total / mDiasCalendario) * mDiasEfectivos) * -1

                    ' No tiene PS (GRAVADO), quitar el credito 
                    If oCalculos.Item("PERC").Total <= 0 Then
                        oCalculos.Item("IMP1").Total = 0
                        oCalculos.Item("CRED").Total = 0
                        oCalculos.Item("800").Total = 0
                    End If
                ElseIf Not oTrabajador.Aplica_Dev_ISR And oCalculos.Item("IMP1").Total < 0 Then
                    oCalculos.Item("IMP1").Total = 0
                    oCalculos.Item("CRED").Total = 0
                    oCalculos.Item("51").Total = 0
                    oCalculos.Item("51A").Total = 0
                End If

            End If


            ' Captures are applied last and override everything above. If both 51 and 51A are
            ' captured, 51A wins because it runs second.
            If oCalculos.Item("51").Capturado Then
                oCalculos.Item("51").Total = oCalculos.Item("51").Cap1
                oCalculos.Item("51A").Total = 0
            End If

            If oCalculos.Item("51A").Capturado Then
                oCalculos.Item("51").Total = 0
                oCalculos.Item("51A").Total = oCalculos.Item("51A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Projects the monthly tax from PGR1 over the periods remaining in the month and charges an
    ''' even share of the remaining tax in this period.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCalculos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The periods remaining include the current one. Example: 4 in the month and current
            ' period 2 gives 3. A value of zero or less is forced to 1, which also avoids dividing
            ' by zero later.
            Dim mSecuencias As Integer = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1

            If mSecuencias <= 0 Then
                mSecuencias = 1
            End If

            Dim mPercepCAP As Double
            Dim mDiferencia As Double

            ' A captured PGR1 is used directly as the base without projection. Otherwise the base
            ' is the current PGR1 times the remaining periods plus the month's accumulated PGR1.
            ' Example: 5000 * 3 + 4000 = 19000.
            If oCalculos.Item("PGR1").Capturado Then
                'Se alimenta con las captura si las hubiera
                oCalculos.Item("PGR1").Total = oCalculos.Item("PGR1").Cap1
                mPercepCAP = oCalculos.Item("PGR1").Total
            Else
                mPercepCAP = (oCalculos.Item("PGR1").Total * mSecuencias) + oManuales.Item("PGR1").AcumuladoMensual
            End If
            'Percepcion Gravada, siempre se debe proyectar para saber en que rango de ISPT quedara

            'Si trajo percepciones grabada
            If oCalculos.Item("PGR1").Total > 0 Then

                ' Taxes are computed only when PGR1's total is positive. Otherwise IMP1, CRED and
                ' SUBS are set to zero, as for a worker with no taxable income this period.
                Dim oTablaProyectada113 As CLS_TABLAS_IMPUESTOS
                Dim oTablaProyectada114 As CLS_TABLAS_IMPUESTOS
                Dim oTablaProyectada115 As CLS_TABLAS_IMPUESTOS
                Dim lfLIMINF As Double
                Dim lfCUOFIJ As Double
                Dim lfPORCEN As Double
                Dim lfISP2P As Double
                Dim mISR_Tabla As Double

                oTablaProyectada113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepCAP)
                oTablaProyectada114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepCAP)
                oTablaProyectada115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepCAP)

                ' IMP1 is the table-113 tax on the projected base, minus the IMP1 already
                ' accumulated this month, unless IMP1 is captured.
                If oCalculos.Item("IMP1").Capturado Then
                    oCalculos.Item("IMP1").Total = oCalculos.Item("IMP1").Cap1
                Else
                    'se hace el calculo
                    lfLIMINF = oTablaProyectada113.LimiteInferior
                    lfCUOFIJ = oTablaProyectada113.CuotaFija
                    lfPORCEN = oTablaProyectada113.Excedente / 100
                    mISR_Tabla = ((mPercepCAP - lfLIMINF) * lfPORCEN) + lfCUOFIJ
                    oCalculos.Item("IMP1").Total = (mISR_Tabla) - oManuales.Item("IMP1").AcumuladoMensual
                End If

                If oCalculos.Item("CRED").Capturado Then
                    oCalculos.Item("CRED").Total = oCalculos.Item("CRED").Cap1
                Else
                    ' CRED is table 115's CuotaFija minus the CRED already accumulated, unless
                    ' CRED is captured.
                    lfISP2P = oTablaProyectada115.CuotaFija
                    oCalculos.Item("CRED").Total = (lfISP2P) - oManuales.Item("CRED").AcumuladoMensual
                End If

                ' Both values, captured ones included, are divided by the remaining periods.
                ' Example: 3000 of tax minus 600 accumulated over 3 periods gives 800 now.
                oCalculos.Item("IMP1").Total = oCalculos.Item("IMP1").Total / mSecuencias
                oCalculos.Item("CRED").Total = oCalculos.Item("CRED").Total / mSecuencias 'Credito al Salario

            Else
                'Se deja con 0, no hay grabado, hubo la baja en la 1ra quincena
                oCalculos.Item("IMP1").Total = 0
                oCalculos.Item("CRED").Total = 0
                oCalculos.Item("SUBS").Total = 0
            End If

            mDiferencia = oCalculos.Item("IMP1").Total - oCalculos.Item("CRED").Total

            ' A positive difference becomes 51 and a negative one becomes 51A. Zero leaves both as
            ' they were.
            If mDiferencia > 0 Then
                oCalculos.Item("51").Total = mDiferencia
                oCalculos.Item("51A").Total = 0
            ElseIf mDiferencia < 0 Then
                oCalculos.Item("51").Total = 0
                oCalculos.Item("51A").Total = mDiferencia
            End If

            'Si se hubiera Capturado el 51 o 51A, al final de cuentas siempre se sobreescribe, respetando lo que venga
            If oCalculos.Item("51").Capturado Then

                ' A captured 51 takes its first non-zero capture and clears 51A. If all three
                ' captures are zero, the computed 51 is kept but 51A is still cleared.
                If oCalculos.Item("51").Cap1 <> 0 Then
                    oCalculos.Item("51").Total = oCalculos.Item("51").Cap1
                ElseIf oCalculos.Item("51").Cap2 <> 0 Then
                    oCalculos.Item("51").Total = oCalculos.Item("51").Cap2
                ElseIf oCalculos.Item("51").Cap3 <> 0 Then
                    oCalculos.Item("51").Total = oCalculos.Item("51").Cap3
                End If

                oCalculos.Item("51A").Total = 0
            End If

            If oCalculos.Item("51A").Capturado Then

                ' A captured 51A is applied after 51, so it wins when both are captured, and it
                ' clears 51.
                If oCalculos.Item("51A").Cap1 <> 0 Then
                    oCalculos.Item("51A").Total = oCalculos.Item("51A").Cap1
                ElseIf oCalculos.Item("51A").Cap2 <> 0 Then
                    oCalculos.Item("51A").Total = oCalculos.Item("51A").Cap2
                ElseIf oCalculos.Item("51A").Cap3 <> 0 Then
                    oCalculos.Item("51A").Total = oCalculos.Item("51A").Cap3
                End If

                oCalculos.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable entry point that passes the Operacion string to CalculaISRNominaIncisoCMixto,
    ''' which does the whole calculation.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function
#End Region
#End Region

End Class
