' Computes payroll concept amounts for one worker and period, writing Total, Exento and Gravado
' onto CLS_CONCEPTO entries looked up by string key in mCONCEPTOS. Most formulas also read other
' entries (DVIG, DVAC, DPEND, 01, 05, 20, 31, 54, 71) and add into accumulator entries such as
' PSGR, PGR1, EX44, EX49 and EXEN, so those inputs must be filled in before a formula runs. For
' example, p_45 must run before p_45A. Base rates come from the shared gPARAMS02. Each method
' catches its own exceptions and shows them in a MessageBox, so processing continues with whatever
' values had already been written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_PERIODOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured input wins: the first nonzero of Cap1, Cap2, Cap3 becomes Total, or 0 if all three
    ''' are zero. Otherwise Total is half of 20% of the daily base times the summed DVIG, DVAC and
    ''' DPEND totals. The whole amount is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' AplicaUma must equal "SI" to use UMA_Diario. Any other value, including empty, falls
            ' back to SalarioMinimoDf.
            Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mConcepto As CLS_CONCEPTO : mConcepto = mCONCEPTOS.Item("40")
            If mConcepto.Capturado = True Then
                ' GoTo DEFINIDO skips the remaining captures, so Cap1 takes priority over Cap2,
                ' and Cap2 over Cap3.
                If mConcepto.Cap1 <> 0 Then mConcepto.Total = mConcepto.Cap1 : GoTo DEFINIDO
                If mConcepto.Cap2 <> 0 Then mConcepto.Total = mConcepto.Cap2 : GoTo DEFINIDO
                If mConcepto.Cap3 <> 0 Then mConcepto.Total = mConcepto.Cap3 : GoTo DEFINIDO
                mConcepto.Total = 0
            Else
                ' Example: with a daily base of 100 and DVIG+DVAC+DPEND = 15, mSuma = 20 * 15 =
                ' 300, and Total becomes 150.
                Dim mSuma As Double = (mSalarioMinimo * 0.2) * (mCONCEPTOS.Item("DVIG").Total +
                                                                mCONCEPTOS.Item("DVAC").Total +
                                                                mCONCEPTOS.Item("DPEND").Total)
                ' Both branches divide by 2, so TipoTrabajador does not change the result here.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    mConcepto.Total = mSuma / 2
                Else
                    mConcepto.Total = mSuma / 2
                End If
            End If
DEFINIDO:
            ' Exento is forced to 0, so Gravado equals Total on both the captured and the computed
            ' path.
            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_40_PremioPuntualidad, applied to concept 41 with its own AplicaUma flag.
    ''' Changing one method does not affect the other.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mConcepto As CLS_CONCEPTO : mConcepto = mCONCEPTOS.Item("41")
            If mConcepto.Capturado = True Then
                If mConcepto.Cap1 <> 0 Then mConcepto.Total = mConcepto.Cap1 : GoTo DEFINIDO
                If mConcepto.Cap2 <> 0 Then mConcepto.Total = mConcepto.Cap2 : GoTo DEFINIDO
                If mConcepto.Cap3 <> 0 Then mConcepto.Total = mConcepto.Cap3 : GoTo DEFINIDO
                mConcepto.Total = 0
            Else
                Dim mSuma As Double = (mSalarioMinimo * 0.2) * (mCONCEPTOS.Item("DVIG").Total +
                                                                mCONCEPTOS.Item("DVAC").Total +
                                                                mCONCEPTOS.Item("DPEND").Total)
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    mConcepto.Total = mSuma / 2
                Else
                    mConcepto.Total = mSuma / 2
                End If
            End If
DEFINIDO:
            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42 as a percentage of SueldoDiario times the summed day concepts. The
    ''' amount is capped at mSuma, and its exempt part is limited by what remains of a monthly
    ''' exempt ceiling after EX42's monthly accumulation. Results are written to 42, EX42 and PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            'UMA
                            Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            'EXENTO COMPLEMENTO
                            Dim mExentoComplemento2 As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' mSuma is the cap on the computed amount: with a base of 100 it is
                            ' 100*30*10*0.13 = 3900, halved to 1950.
                            Dim mSuma As Double
                            Dim mExentoComplemento As Double
                            'TOPES EXENTOS=============
                            mSuma = mSalarioMinimo * 30 * 10 * 0.13

                            'Complemento
                            mSuma = mSuma / 2 ' el complemento

                            'ExentoTope
                            mExentoComplemento = mExentoComplemento2 * 30 * 10 * 0.13

                            'Congruente con cliclo 2020
                            mExentoComplemento = mExentoComplemento - .Item("EX42").AcumuladoMensual

                            ' A month whose accumulated EX42 already exceeds the ceiling gets no
                            ' further exemption, rather than a negative one.
                            mExentoComplemento = IIf(mExentoComplemento <= 0, 0, mExentoComplemento)

                            Dim mDVIG As Integer = mPERIODO.Dias
                            Dim mDVAC As Integer
                            Dim mTotal As Double, mPorc As Double
                            'OJO 1er PERIODO ENERO
                            With mCONCEPTOS.Item("42")
                                If .Capturado = True Then
                                    ' Both IIf branches yield Cap1, so only Cap1 is used when
                                    ' captured, and a captured amount is not capped by mSuma.
                                    mTotal = IIf(.Cap1 = 0, 0, .Cap1)
                                    If mTotal > mExentoComplemento Then
                                        mCONCEPTOS.Item("42").Exento = mExentoComplemento
                                    Else
                                        mCONCEPTOS.Item("42").Exento = mTotal
                                    End If
                                Else
                                    ' The summed totals are stored in an Integer, so a fractional
                                    ' day sum is rounded before use.
                                    mDVAC = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total
                                    ' Only a TipoTrabajador starting with "S" uses FondoAhorroSp;
                                    ' every other type, including an empty one, uses
                                    ' FondoAhorroCp.
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                        mPorc = gPARAMS02.FondoAhorroSp
                                    Else
                                        mPorc = gPARAMS02.FondoAhorroCp
                                    End If
                                    ' Example: SueldoDiario 500, 15 days, mPorc 0.13 gives 975,
                                    ' below the 1950 cap. With an exempt ceiling of 3900 minus an
                                    ' accumulated 1000 = 2900, Exento is 975.
                                    mTotal = mTRABAJADOR.SueldoDiario * mDVAC * mPorc 'MEJOR EN BASE A LAS INCIDENCIAS
                                    If mTotal > mSuma Then mTotal = mSuma 'TOPE
                                    If mTotal > mExentoComplemento Then
                                        mCONCEPTOS.Item("42").Exento = mExentoComplemento
                                    Else
                                        mCONCEPTOS.Item("42").Exento = mTotal
                                    End If

                                End If
                                mCONCEPTOS.Item("42").Total = mTotal
                                ' Inside this With block, .Exento is concept 42's Exento just
                                ' assigned, so EX42 mirrors it.
                                mCONCEPTOS.Item("EX42").Total = .Exento
                                ' PSGR is added to, not assigned, so it collects taxable parts
                                ' from several formulas; running this twice for the same worker
                                ' counts 42 twice.
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                            End With
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: the first nonzero Cap or 0. Not captured: Total keeps whatever it already held. In
    ''' both cases Exento and Gravado are set to 0.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo DEFINIDO
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo DEFINIDO
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo DEFINIDO
                    .Total = 0
                    GoTo DEFINIDO
                End If
DEFINIDO:
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: the first nonzero Cap. Otherwise Total comes from the saldo stored under key "54"
    ''' when one exists. If every Cap is zero, or no saldo exists, Total is left unchanged. The
    ''' amount is fully exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then .Total = .Cap1 : GoTo DEFINIDO
                        If .Cap2 <> 0 Then .Total = .Cap2 : GoTo DEFINIDO
                        If .Cap3 <> 0 Then .Total = .Cap3 : GoTo DEFINIDO
                    Else
                        ' The IsNot Nothing check lets a worker with no "54" saldo pass without an
                        ' exception.
                        If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo
                    End If
DEFINIDO:
                    .Exento = .Total
                    .Gravado = .Total - .Exento
                    ' EX44 is also added to by p_44A, so it holds the exempt sum of both concepts
                    ' 44 and 44A.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 for concept 44A, including reading saldo "54" and adding into the shared EX44
    ''' accumulator.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44A")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then .Total = .Cap1 : GoTo DEFINIDO
                        If .Cap2 <> 0 Then .Total = .Cap2 : GoTo DEFINIDO
                        If .Cap3 <> 0 Then .Total = .Cap3 : GoTo DEFINIDO
                    Else
                        If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo
                    End If
DEFINIDO:
                    .Exento = .Total
                    .Gravado = .Total - .Exento
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: the first nonzero Cap or 0. Otherwise Total is concept 54's AcumuladoAnual minus
    ''' half of concept 71's Total, so 71 must be calculated first. Exento and Gravado are not
    ''' touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo DEFINIDO
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo DEFINIDO
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo DEFINIDO
                    .Total = 0
                    GoTo DEFINIDO
                End If
                ' Example: AcumuladoAnual 10000 and a 71 Total of 800 give 10000 - 400 = 9600.
                .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
DEFINIDO:
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_43 written to 43A; it also reads 54 and 71, so both concepts get the same
    ''' computed amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo DEFINIDO
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo DEFINIDO
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo DEFINIDO
                    .Total = 0
                    GoTo DEFINIDO
                End If
                .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
DEFINIDO:
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In the period flagged IsMesInicio, the method returns before the Try and writes nothing.
    ''' Otherwise the amount is capped at 30 daily bases, and its exempt part is limited to a 30-day
    ''' ceiling less EX49's monthly accumulation.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mExento As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' mDVIGA and mSueldoBase bring in amounts already accumulated earlier in
                        ' the month from mANUALES, so a month-end run can cover the whole month.
                        With mANUALES
                            'PROVISIONAL 2020
                            If mPERIODO.IsMesInicio = True Then GoTo SALTA1
                            ' Summing into Integer rounds fractional day totals.
                            Dim mDVIG As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total
                            Dim mDVIGA As Integer = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            Dim mDiasMontoMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim mSueldoBase As Double = mANUALES.Item("01").AcumuladoMensual + mANUALES.Item("05").AcumuladoMensual + mANUALES.Item("20").AcumuladoMensual

                            'INICIA LABORES EN EL MES...ENTRA CON TODOS SUS DERECHOS DE UNA VEZ
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                ' For a worker whose FechaIngreso falls inside this period,
                                ' prior-month accumulations are ignored and only this period's
                                ' figures are used.
                                mDVIGA = 0
                                mSueldoBase = 0
                            End If

                            Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mExentoComplemento2 As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim mSuma As Double
                            Dim mExentoComplemento As Double
                            'TOPES EXENTOS
                            mSuma = mSalarioMinimo * 30
                            ' The cap and the exempt ceiling are both passed through Redondea
                            ' before comparison, so totals are compared with rounded limits.
                            mSuma = Redondea(mSuma)

                            'ExentoTope
                            mExentoComplemento = mExentoComplemento2 * 30

                            'Congruente con cliclo 2020
                            mExentoComplemento = mExentoComplemento - .Item("EX49").AcumuladoMensual

                            ' A month already past its exempt ceiling gets Exento 0 instead of a
                            ' negative value.
                            mExentoComplemento = IIf(mExentoComplemento <= 0, 0, mExentoComplemento)
                            mExentoComplemento = Redondea(mExentoComplemento)

                            Dim mTotal As Double = 0
                            Dim mPorc As Double
                            ' Captured input, or the month-end period, takes this branch; any
                            ' other period uses the FondoAhorro-style Cp percentage below only
                            ' when ValesDespensaCp > 0.
                            If mPERIODO.IsMesFin = True Or mCONCEPTOS.Item("45").Capturado = True Then
                                If mCONCEPTOS.Item("45").Capturado = True Then
                                    ' Captured uses only Cap1, and it is not capped by mSuma.
                                    mTotal = mCONCEPTOS.Item("45").Cap1
                                    If mTotal > mExentoComplemento Then
                                        mExento = mExentoComplemento
                                    Else
                                        mExento = mTotal
                                    End If
                                Else
                                    ' "S" workers are paid per day: ((base * mPorc) / 30) * days.
                                    ' Example: base 100, mPorc 0.4, 30 days gives 400.
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mPERIODO.IsMesFin = True Then
                                        mPorc = gPARAMS02.ValesDespensaSp
                                        mTotal = ((mSalarioMinimo * mPorc) / 30) * (mDVIG + mDVIGA)
                                    ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And mPERIODO.IsMesFin = True Then
                                        mPorc = gPARAMS02.ValesDespensaCp
                                        Dim mSueldosTrab As Double = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mSueldoBase)
                                        mTotal = mSueldosTrab * mPorc
                                    End If
                                    ' A TipoTrabajador starting with neither "S" nor "C" leaves
                                    ' mTotal at 0, so nothing is assigned at ASIGNANDO.
                                    mTotal = Redondea(mTotal)
                                    If mTotal > mSuma Then mTotal = mSuma 'TOPE
                                    If mTotal > mExentoComplemento Then
                                        mExento = mExentoComplemento
                                    Else
                                        mExento = mTotal
                                    End If
                                End If
                                GoTo ASIGNANDO
                            Else
                                ' Periods other than month end are computed only when
                                ' ValesDespensaCp is positive, whatever the worker type; otherwise
                                ' mTotal stays 0.
                                mPorc = gPARAMS02.ValesDespensaCp
                                If mPorc > 0 Then
                                    mTotal = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mSueldoBase) * mPorc
                                    mTotal = Redondea(mTotal)
                                    If mTotal > mSuma Then mTotal = mSuma 'TOPE
                                    If mTotal > mExentoComplemento Then
                                        mExento = mExentoComplemento
                                    Else
                                        mExento = mTotal
                                    End If
                                End If
                            End If
ASIGNANDO:
                            ' Values are written only for a positive total, so a zero result keeps
                            ' any values already on 45 and EX49.
                            If mTotal > 0 Then
                                mCONCEPTOS.Item("45").Total = mTotal
                                ' EX49 is assigned here rather than added to, which is why p_45A,
                                ' adding to EX49, must run after this method.
                                mCONCEPTOS.Item("EX49").Total = mExento

                                mCONCEPTOS.Item("45").Exento = mExento
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave is included in the message to show which worker failed.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
' Target of the IsMesInicio jump; it sits outside the Try, so that path skips all calculation.
SALTA1:
    End Function

    ''' <summary>
    ''' Adds concept 45A on top of 45. 45A is fully taxable on its own record, yet is added to EX49,
    ''' EXEN and 49's Exento. Most lines use +=, so a second run for the same worker accumulates
    ''' again.
    ''' </summary>
    Public Function p_45A_COMPLEMENTO_VALES(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without capture, Total keeps its existing value.
                If .Item("45A").Capturado = True Then .Item("45A").Total = .Item("45A").Cap1
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                .Item("EX49").Total += .Item("45A").Total
                .Item("EXEN").Total += .Item("45A").Total
                ' 49 is rebuilt as the sum of 45 and 45A, so 45 must already be final.
                .Item("49").Total = .Item("45").Total + .Item("45A").Total
                ' Exento is added to rather than assigned, so 49's Exento must already hold 45's
                ' exempt part from elsewhere.
                .Item("49").Exento += .Item("45A").Total
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_COMPLEMENTO_VALES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Subsidio_Incap is nonzero. Cap1 pays 40% of SueldoDiario per day; Cap2 pays
    ''' full SueldoDiario per day; Cap3 is a fixed amount. Example: SueldoDiario 500 with Cap1 = 3
    ''' gives 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' Mode 1 makes the amount fully taxable and mode 2 fully exempt. Any other
                        ' nonzero mode sets Total but leaves Exento and Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If

                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero Cap whether or not Capturado is set. When all are zero, Total keeps
    ''' its prior value. That value is still added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only when Capturado; otherwise Total is left unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado = True Then .Item("890Z").Total = .Item("890Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_890Z_AJUSTE_ for the key 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado = True Then .Item("590Z").Total = .Item("590Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 31 marked Reglamento 86, spreads its taxable part over a month. The method
    ''' computes the extra ISPT that this monthly slice adds on top of a month of salary, turns that
    ''' into a rate, and applies it to the whole taxable amount. The result is added into concept
    ''' 51.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mISR_BASE_ As New CLS_IMPUESTOS
        Dim mISR_86_ As New CLS_IMPUESTOS
        Dim mISR_AUX_ As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                ' Day count of the month of FechaInicial, so the salary base varies between 28 and
                ' 31 days.
                Dim mEntero As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'FORMULAR REGIMEN NUEVO
                Dim mBaseGravaCp As Double = mTRABAJADOR.SueldoDiario * mEntero
                ' Tax on salary alone; it is subtracted later so that only the increment caused by
                ' concept 31 remains.
                mISR_BASE_.CalculoReglamento113SinSubsEmp_(mBaseGravaCp)

                Dim mPTU As Double
                Dim mPTU_MENSUAL As Double
                Dim mBase_REGLAMENTO_86 As Double
                Dim mISR_REGLAMENTO_86 As Double
                Dim mImporte_REGLAMENTO_86 As Double
                If .Item("31").Reglamento = 86 Then
                    mPTU = .Item("31").Total - .Item("EX31").Total
                    ' Example: a taxable amount of 36500 gives (36500 / 365) * 30.4 = 3040 per
                    ' month.
                    mPTU_MENSUAL = (mPTU / 365) * 30.4 'Mensualizacion
                    mBase_REGLAMENTO_86 = mBaseGravaCp + mPTU_MENSUAL
                    mISR_86_.CalculoReglamento113SinSubsEmp_(mBase_REGLAMENTO_86)
                    ' Example: if ISPT rises by 304 when 3040 is added, the rate is 304 / 3040 =
                    ' 0.1, and the amount is 36500 * 0.1 = 3650.
                    mISR_REGLAMENTO_86 = mISR_86_.ISPT - mISR_BASE_.ISPT
                    ' This guard prevents a division by zero when the taxable part of 31 is zero.
                    If mPTU_MENSUAL <> 0 Then
                        Dim mPORCENTAJE As Double = mISR_REGLAMENTO_86 / mPTU_MENSUAL
                        mImporte_REGLAMENTO_86 = mPTU * mPORCENTAJE
                    Else
                        mImporte_REGLAMENTO_86 = 0
                    End If
                Else
                    mImporte_REGLAMENTO_86 = 0
                End If

                ' Adds to 51 rather than assigning, so any amount already placed on 51 by the
                ' table calculation is kept.
                .Item("51").Total += mImporte_REGLAMENTO_86

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla with the same arguments. Being Overridable, a
    ''' derived class can replace it, and any exception is shown instead of propagated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

End Class
