' Payroll formula routines for the partial class, each reading and writing entries of a shared
' concept collection keyed by codes such as "PGR1", "IMP1", "51" or "52". Every routine receives
' the worker, the period and the current concept collection, and some also receive annual
' accumulations or balance records; results go into the Total, and sometimes the Saldo, of fixed
' entries. A captured entry (Capturado, Cap1 to Cap3) usually overrides the computed value.
' Several routines read totals that others write, so call order matters: "51", "51A" and "52" feed
' d_55, "45" feeds d_53 and d_53A, "42" feeds d_54, and "890Z"/"590Z" from d_51D are checked by
' d_51x. Each routine catches its own exceptions and shows them in a message box instead of
' raising them, leaving any entries already written in place.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month's taxable income from "PGR1", applies table 113 to the projection,
    ''' subtracts the tax already accumulated in mANUALES, and spreads the remainder over the
    ''' sequences left in the month. For example, with SecuenciasMes 4 and SecuenciaActual 2, three
    ''' sequences remain; a "PGR1" total of 1000 with 800 accumulated projects to 3800.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRA As CLS_TRABAJADORc

        Try
            mTRA = mTRABAJADOR
            With mCONCEPTOS
                Dim LimiteInferior, CuotaFija, Excedente As Double
                Dim tablaIMP1, tablaCRED, tablaISSAN As CLS_TABLAS_IMPUESTOS
                Dim diferencia As Double
                Dim Percepciones As Double
                Dim Importe As Double
                Dim ImporteR As Double
                Dim iFaltantes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If iFaltantes <= 0 Then iFaltantes = 1
                ' A captured "PGR1" is taken as the full amount to tax. It is neither multiplied
                ' by the remaining sequences nor added to the accumulated amount.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Percepciones = .Item("PGR1").Total
                Else
                    Percepciones = .Item("PGR1").Total * iFaltantes + mANUALES.Item("PGR1").AcumuladoMensual
                End If
                ' With no positive "PGR1", both taxes become zero. The difference below is then
                ' zero, so "51" and "51A" keep their prior values unless one of them is captured.
                If .Item("PGR1").Total > 0 Then
                    tablaIMP1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepciones)
                    tablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Percepciones)
                    tablaISSAN = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Percepciones)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimiteInferior = tablaIMP1.LimiteInferior
                        CuotaFija = tablaIMP1.CuotaFija
                        Excedente = tablaIMP1.Excedente / 100
                        ' Worked example: projection 3800, lower limit 3000, excedente 10 (0.10),
                        ' fixed fee 200 gives 800 * 0.10 + 200 = 280. With 100 already
                        ' accumulated, "IMP1" becomes 180.
                        Importe = (Percepciones - LimiteInferior) * Excedente + CuotaFija
                        .Item("IMP1").Total = Importe - mANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        'Cuota Fija
                        ImporteR = tablaISSAN.CuotaFija
                        ' The credit is table 115's fixed fee for the projected income, less the
                        ' credit already accumulated this month.
                        .Item("CRED").Total = ImporteR - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                    ' Both captured and computed amounts are divided here, so a captured value is
                    ' treated as the month's remainder. In the example, 180 / 3 = 60 per sequence.
                    .Item("IMP1").Total = .Item("IMP1").Total / iFaltantes
                    .Item("CRED").Total = .Item("CRED").Total / iFaltantes
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' A positive difference goes to "51" and a negative one to "51A", keeping its
                ' minus sign. Exactly zero changes neither entry.
                diferencia = .Item("IMP1").Total - .Item("CRED").Total

                If diferencia > 0 Then
                    .Item("51").Total = diferencia
                    .Item("51A").Total = 0
                ElseIf diferencia < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = diferencia
                End If
                ' A captured "51" overrides the split and clears "51A". Because the "51A" check
                ' runs afterwards, if both are captured, "51A" wins and "51" ends at zero.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged. The only
    ''' added behaviour is the error message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the "48" total directly with table 113, with no projection, no accumulated deduction
    ''' and no credit. The whole result goes to "51" and "51A" is zeroed. For example, "48" = 5000,
    ''' limit 4000, 20%, fee 300 gives 1000 * 0.20 + 300 = 500.
    ''' </summary>
    Public Overridable Function d_51_ISPTSINSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRA As CLS_TRABAJADORc
        Try
            mTRA = mTRABAJADOR
            With mCONCEPTOS

                Dim tabla113 As CLS_TABLAS_IMPUESTOS
                Dim LimiteInferior, CuotaFija, Excedente As Double
                Dim importe As Double
                Dim sdoIngresos As Double = .Item("48").Total

                .Item("IMP1").Total = 0
                .Item("CRED").Total = 0

                tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(sdoIngresos)

                LimiteInferior = tabla113.LimiteInferior
                CuotaFija = tabla113.CuotaFija
                Excedente = tabla113.Excedente / 100
                importe = (sdoIngresos - LimiteInferior) * Excedente + CuotaFija

                .Item("IMP1").Total = importe

                Dim IMP1 As Double = .Item("IMP1").Total

                .Item("51").Total = IMP1
                .Item("51A").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPTSINSUBS_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax caused by the taxable parts of "30" and "21" using a proportional
    ''' method. It compares a baseline tax on 30 days of salary with the tax after adding each
    ''' amount's 30-day share. The ratio of the two taxes' difference to that share is applied to
    ''' the full taxable amount, and the sum is written to "51B".
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim obj113 As New CLS_IMPUESTOS
        Dim obj113a As New CLS_IMPUESTOS
        Dim obj113b As New CLS_IMPUESTOS
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mscDiasMes As Integer = 30
            Dim mSueldoMes As Double
            Dim mImpGrav As Double
            Dim mImpExen As Double
            Dim mImpTotal As Double
            Dim mImpGravDiario As Double
            Dim mDifImpGrav As Double
            Dim mImpuestos As Double
            Dim mPrimaProm As Double


            ' The baseline uses a fixed 30-day month: SueldoDiario 300 gives 9000, and obj113
            ' holds its tax for both comparisons below.
            mSueldoMes = mTRABAJADOR.SueldoDiario * mscDiasMes
            obj113.CalculoReglamento113SinSubsEmp_(mSueldoMes)

            If mCON("30").Reglamento = 86 Then
                If mCON("51B").Capturado Then
                    mImpGravDiario = mCON("51B").Cap1
                Else
                    mImpGrav = mCON("30").Total - mCON("EX30").Total
                    ' Worked example: "30" = 7300 with EX30 0 gives a 30-day share of 600. If the
                    ' tax on 9600 exceeds the tax on 9000 by 90, the rate is 0.15, and the "30"
                    ' portion becomes 7300 * 0.15 = 1095.
                    mImpGravDiario = CDbl(mImpGrav) / 365 * mscDiasMes
                    mImpTotal = mSueldoMes + mImpGravDiario
                    obj113a.CalculoReglamento113SinSubsEmp_(mImpTotal)
                    mImpuestos = obj113a.ISPT - obj113.ISPT
                    If mImpGravDiario <> 0 Then
                        mPrimaProm = mImpuestos / mImpGravDiario
                        mImpGravDiario = mImpGrav * mPrimaProm
                    Else
                        mImpGravDiario = 0
                    End If

                    ' The "30" portion is dropped when either "890Z" or "590Z" is captured and
                    ' either has a nonzero Cap1. d_51D writes those entries from a captured "51D".
                    If (mCON("890Z").Capturado Or mCON("590Z").Capturado) And _
                            (mCON("890Z").Cap1 <> 0 Or mCON("590Z").Cap1 <> 0) Then
                        mImpGravDiario = 0
                    End If
                End If
            Else
                mImpGravDiario = 0
            End If


            ' Same method for "21" minus "EX21". Here mDifImpGrav holds the 30-day share and
            ' mImpExen ends as the resulting tax portion. A zero share yields zero rather than a
            ' division.
            If mCON("21").Reglamento = 86 Then
                mImpGrav = mCON("21").Total - mCON("EX21").Total
                mDifImpGrav = CDbl(mImpGrav) / 365 * mscDiasMes
                mImpExen = mSueldoMes + mDifImpGrav
                obj113b.CalculoReglamento113SinSubsEmp_(mImpExen)
                mImpuestos = obj113b.ISPT - obj113.ISPT
                If mDifImpGrav <> 0 Then
                    mPrimaProm = mImpuestos / mDifImpGrav
                    mImpExen = mImpGrav * mPrimaProm
                Else
                    mImpExen = 0
                End If
            Else
                mImpExen = 0
            End If
            ' This overwrites any earlier "51B" total, including one set from its captures.
            mCON("51B").Total = mImpGravDiario + mImpExen


            ' In a period flagged IsEspecial but not IsEspecial2, the regular tax entries are
            ' cleared so only "51B" carries tax for it.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON("51A").Total = 0
                mCON("51").Total = 0
                mCON("IMP1").Total = 0
                mCON("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives an effective rate as the tax on one month's salary divided by that salary, then
    ''' applies it to the "PGR3" total and stores the result in "51C". For example, 31 days at 300
    ''' gives 9300; a tax of 930 gives 0.10, so a "PGR3" of 2000 yields 200.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer
        Dim mSueldoMes As Double
        Dim mIngresos As Double
        Dim mPrimaProm As Double = 0
        Dim mImpGrav As Double
        Dim obj113 As New CLS_IMPUESTOS
        Try
            mCON = mCONCEPTOS
            ' Uses the real length of the month of FechaInicial (28 to 31 days), unlike the fixed
            ' 30 in d_51x.
            mDias = System.DateTime.DaysInMonth( _
                Year(mPERIODO.FechaInicial), _
                Month(mPERIODO.FechaInicial))
            mSueldoMes = mTRABAJADOR.SueldoDiario * mDias
            obj113.CalculoReglamento113_(mSueldoMes)
            ' The division is floating-point, so a zero monthly salary produces a non-finite rate
            ' instead of an exception.
            mPrimaProm = obj113.ISPT / mSueldoMes
            mIngresos = mCON("PGR3").Total
            mImpGrav = mIngresos * mPrimaProm
            mCON("51C").Total = mImpGrav
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured "51D" amount into "890Z" when negative, stored as a positive number, or
    ''' into "590Z" when positive. For example, Cap1 -250 sets "890Z" to 250. The capture is then
    ''' consumed, so a second call does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' The reset runs even when Cap1 is zero, so a captured zero simply clears the
                    ' capture.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If all three are
    ''' zero, the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "51C" takes Cap1, or zero. Otherwise each "51C" balance contributes its
    ''' installment, capped at what remains, and the leftover is stored in Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSALDO As CLS_SALDOS, cant As Double
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' With no balance collection the total is left untouched.
                If mSALDOS Is Nothing = False Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Worked example: Saldo 300 and Descuento 100 give cant 200, so 100 is
                            ' added and Saldo becomes 200. Saldo 80 and Descuento 100 give cant
                            ' -20, so 80 is added and Saldo becomes 0.
                            cant = mSALDO.Saldo - mSALDO.Descuento
                            ' The amount is added to whatever "51C" already holds. With several
                            ' matching balances the totals accumulate, but Saldo keeps only the
                            ' last one's remainder.
                            mCONCEPTOS.Item("51C").Total += IIf(cant > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(cant > 0, cant, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero capture in Cap1 to Cap3. Otherwise it computes the contribution only
    ''' when "01" is positive, as five rate-based parts over the period's days using the dated rate
    ''' row.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mySql As String
        Dim pat_() As DataRow, pat As DataRow
        Dim cpt, pdt, crpt, ivt, cvt As Double
        Dim cvst, ivst As Integer
        Try
            With mCONCEPTOS
                Dim _3SalMin As Double
                ' The base is UMA_Diario when AplicaUma is "SI" and SalarioMinimoDf otherwise;
                ' both variables receive the same value.
                _3SalMin = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim iCP, iRT, iCV, iGS, iGA As Double
                Dim salMin As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                If .Item("52").Cap1 <> 0 Then
                    .Item("52").Total = .Item("52").Cap1
                ElseIf .Item("52").Cap2 <> 0 Then
                    .Item("52").Total = .Item("52").Cap2
                ElseIf .Item("52").Cap3 <> 0 Then
                    .Item("52").Total = .Item("52").Cap3
                Else
                    If .Item("01").Total > 0 Then
                        ' The exemption threshold always uses SalarioMinimoDf times 1.0452,
                        ' whatever AplicaUma says. Below it, "52" and "52A" are zeroed.
                        If mTRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                            .Item("52").Total = 0
                            .Item("52A").Total = 0
                        Else
                            Dim SD As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                            Dim BONO As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + _
                                                  .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados
                            Dim SDI As Double = mTRABAJADOR.SueldoIntegrado

                            ' Takes the newest rate row dated up to the period's start. With no
                            ' row, every rate stays 0 and the total is 0.
                            pat_ = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            If pat_.Length > 0 Then
                                pat = pat_(0)
                                ' Null columns read as 0, so a row with missing rates simply
                                ' contributes nothing for those parts.
                                cpt = IIf(Not IsDBNull(pat!cpt), pat!cpt, 0)
                                pdt = IIf(Not IsDBNull(pat!pdt), pat!pdt, 0)
                                crpt = IIf(Not IsDBNull(pat!crpt), pat!crpt, 0)
                                ivt = IIf(Not IsDBNull(pat!ivt), pat!ivt, 0)
                                cvt = IIf(Not IsDBNull(pat!cvt), pat!cvt, 0)
                                cvst = IIf(Not IsDBNull(pat!cvst), pat!cvst, 0)
                                ivst = IIf(Not IsDBNull(pat!ivst), pat!ivst, 0)
                            End If

                            ' The days counted are DVIG + DPEND + DVAC + DPXP. Absences are fixed
                            ' at zero, so all parts use the full count.
                            Dim iDias As Integer = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total
                            Dim iDiasFaltas As Integer = 0
                            Dim iDiasIncap As Integer = .Item("DINCAP").Total

                            ' Only the integrated salary above three times the base is charged.
                            ' For example, SDI 500, base 100, cpt 1.1 and 15 days give (500 - 300)
                            ' * 0.011 * 15 = 33; a lower SDI floors at 0.
                            iCP = (SDI - _3SalMin * 3) * (cpt / 100) * (iDias - iDiasFaltas)
                            If iCP < 0 Then iCP = 0
                            iRT = SDI * (pdt / 100) * (iDias - iDiasFaltas)
                            iGA = SDI * (crpt / 100) * (iDias - iDiasFaltas)
                            ' The salary is capped at ivst times the base. For example, with ivst
                            ' 25 and base 100 the cap is 2500, so an SDI of 500 is charged in
                            ' full; the "iCV" branch below caps with cvst in the same way.
                            If mTRABAJADOR.SueldoIntegrado >= ivst * _3SalMin Then
                                iGS = _3SalMin * ivst * (ivt / 100) * iDias
                            Else
                                iGS = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * iDias
                            End If
                            If mTRABAJADOR.SueldoIntegrado >= cvst * _3SalMin Then
                                iCV = _3SalMin * cvst * (cvt / 100) * iDias
                            Else
                                iCV = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * iDias
                            End If

                            If iCP < 0 Then iCP = 0

                            ' A computed contribution always clears "52A". The capture branches
                            ' above leave "52A" as it was.
                            .Item("52").Total = iCP + iRT + iGA + iGS + iCV
                            .Item("52A").Total = 0
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a captured "52B", taking the first nonzero of Cap1 to Cap3, or zero. An
    ''' uncaptured entry keeps its total.
    ''' </summary>
    Public Function d_52B_IMSS_PANT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("52B").Capturado Then
                    If .Item("52B").Cap1 <> 0 Then
                        .Item("52B").Total = .Item("52B").Cap1
                    ElseIf .Item("52B").Cap2 <> 0 Then
                        .Item("52B").Total = .Item("52B").Cap2
                    ElseIf .Item("52B").Cap3 <> 0 Then
                        .Item("52B").Total = .Item("52B").Cap3
                    Else
                        .Item("52B").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_52B_IMSS_PANT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 sets both "53" and "45"; a captured zero leaves both unchanged.
    ''' Otherwise, for a positive "45", "53" gets "45" minus 1 (500 gives 499). Together with the 1
    ''' that d_53A puts in "53A", this makes the two sum to "45".
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasTrab As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    If .Item("45").Total > 0 Then
                        .Item("53").Total = .Item("45").Total - 1
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "53A" takes Cap1. Otherwise it is set to 1 whenever "45" is positive, matching
    ''' the unit that d_53 leaves out of "53".
    ''' </summary>
    Public Function d_53A_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim DiasTrab As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                Else
                    If .Item("45").Total > 0 Then
                        .Item("53A").Total = 1
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors "42" into both "54" and "54A". A captured nonzero Cap1 replaces both, and a captured
    ''' zero leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "54B" only when captured: Cap1, or zero. An uncaptured entry keeps the total it already
    ''' had.
    ''' </summary>
    Public Overridable Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("54B").Capturado Then
                If mCONCEPTOS.Item("54B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54B").Total = mCONCEPTOS.Item("54B").Cap1
                Else
                    mCONCEPTOS.Item("54B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as "54B", applied to "54C".
    ''' </summary>
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("54C").Capturado Then
                If mCONCEPTOS.Item("54C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54C").Total = mCONCEPTOS.Item("54C").Cap1
                Else
                    mCONCEPTOS.Item("54C").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "55" takes Cap1. Otherwise the amount comes from CalculaPensionAlimenticia using
    ''' the current totals of "PERC", "51", "51A", "52" and "NOGR". Those entries must already hold
    ''' this period's values, and the six zeros are passed in place of the other amounts.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRA As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mScdAcumulado As Double
        Try
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            With mCON
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRA.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                            mTRA.ClaveCompania, _
                            mTRA.Clave, _
                            mPER.TipoNomina, _
                            mPER.Clave, _
                            .Item("PERC").Total, _
                            .Item("51").Total, _
                            .Item("51A").Total, _
                            .Item("52").Total, _
                            0, 0, 0, 0, 0, 0, _
                            .Item("NOGR").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
