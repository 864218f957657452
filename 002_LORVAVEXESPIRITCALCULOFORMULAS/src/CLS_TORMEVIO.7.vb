' Works out tax-related payroll concepts and posts them into a concept collection keyed by string
' codes such as "51B", "51C" or "890Z". Each method reads the capture flags and slots (Capturado,
' Cap1 to Cap3) and the totals of other concepts, then writes Total and sometimes Saldo, Exento or
' Gravado on the same shared collection. Most methods let a captured amount override the computed
' one. Some methods read totals that other methods write, so the order of calls matters:
' d_51F_IVA_RETENIDO_ uses the 51J total, and d_51D_AjusteAnualIspt clears the 51D capture that
' d_51D_ISR_AJUSTE_ANUAL_ reads. Every method catches its own exceptions and shows them in a
' message box, so any concepts already written stay as they are.
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 51B to the sum of three marginal taxes: on the taxable bonus (30 minus EX30), on the
    ''' taxable profit sharing (21 minus EX21) and on the whole 29 total. Each part counts only when
    ''' its source concept has Reglamento 86. For each part, the 30-day salary is taxed alone and
    ''' again with the income's 30-day share added. The tax difference divided by that share gives a
    ''' rate, which is applied to the whole income. Example: SueldoDiario 300 gives a base of 9000;
    ''' a bonus of 3650 gives a share of 300; if ISPT goes from 900 to 960, the rate is 0.2 and
    ''' IMP_SP is 730.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PGR30 As CLS_COLLECTION_CONCEPTOS
        Dim SueldoBase, ImporteAguinaldo, SueldoDiarioGW, SueldoBaseAgui, PTU, SueldoDiarioPTU, SueldoBasePTU, Factor, FactorDiario As Double
        Dim IMP_SP, IMP_PTU, IMP_IND As Double
        Dim DiasAguinaldo As Integer
        Dim oimpIndiv As New CLS_IMPUESTOS
        Dim oimpAgui As New CLS_IMPUESTOS
        Dim oimpPTU As New CLS_IMPUESTOS
        Try

            PGR30 = mCONCEPTOS

            IMP_IND = 0
            IMP_SP = 0
            IMP_PTU = 0

            ' This one value sets both the salary period and the share of annual income, so
            ' changing it changes both.
            DiasAguinaldo = 30

            'OJO CON ESTO ya que utilizamos el mismo sueldo para todos
            SueldoBase = (mTRABAJADOR.SueldoDiario * DiasAguinaldo)

            ' The tax on the salary alone is the baseline subtracted in all three branches, so it
            ' must be worked out before any of them.
            oimpIndiv.CalculoReglamento113SinSubsEmp_(SueldoBase)

            'AGUINALDO
            If PGR30("30").Reglamento = 86 Then
                If PGR30("51B").Capturado Then
                    ' When 51B is captured, Cap1 also becomes the final 51B total further down,
                    ' whatever the other parts come to.
                    IMP_SP = PGR30("51B").Cap1
                Else

                    ' Only the taxable part of the bonus is taxed: the total minus its exempt
                    ' companion EX30.
                    ImporteAguinaldo = PGR30("30").Total - PGR30("EX30").Total

                    SueldoDiarioGW = ImporteAguinaldo / 365 * DiasAguinaldo

                    SueldoBaseAgui = SueldoBase + SueldoDiarioGW

                    oimpAgui.CalculoReglamento113SinSubsEmp_(SueldoBaseAgui)

                    Factor = oimpAgui.ISPT - oimpIndiv.ISPT
                    ' A zero share would divide by zero, so that part of the tax is set to zero. A
                    ' negative taxable amount still passes through and can give a negative part.
                    If SueldoDiarioGW <> 0 Then
                        FactorDiario = Factor / SueldoDiarioGW
                        IMP_SP = ImporteAguinaldo * FactorDiario
                    Else
                        IMP_SP = 0
                    End If

                    ' A captured, non-zero annual adjustment in 890Z or 590Z cancels the computed
                    ' bonus tax. The capture is read because in the bonus run d_590Z_AJUSTE_ copies
                    ' it to the 590Z total only after this step.
                    If (PGR30("890Z").Capturado Or PGR30("590Z").Capturado) And (PGR30("890Z").Cap1 <> 0 Or PGR30("590Z").Cap1 <> 0) Then
                        IMP_SP = 0
                    End If
                End If
            Else
                IMP_SP = 0
            End If

            'PTU
            If PGR30("21").Reglamento = 86 Then
                ' Profit sharing follows the same scheme as the bonus, using its exempt companion
                ' EX21.
                PTU = PGR30("21").Total - PGR30("EX21").Total
                SueldoDiarioPTU = PTU / 365 * DiasAguinaldo

                SueldoBasePTU = SueldoBase + SueldoDiarioPTU

                oimpPTU.CalculoReglamento113SinSubsEmp_(SueldoBasePTU)

                Factor = oimpPTU.ISPT - oimpIndiv.ISPT
                If SueldoDiarioPTU <> 0 Then
                    FactorDiario = Factor / SueldoDiarioPTU
                    IMP_PTU = PTU * FactorDiario
                Else
                    IMP_PTU = 0
                End If

            Else
                IMP_PTU = 0
            End If

            'FONACOT
            If PGR30("29").Reglamento = 86 Then
                ' Concept 29 is taxed on its full total, with no exempt part taken off. It reuses
                ' the PTU variables and object, but IMP_PTU is already stored by this point.
                PTU = PGR30("29").Total
                SueldoDiarioPTU = PTU / 365 * DiasAguinaldo

                SueldoBasePTU = SueldoBase + SueldoDiarioPTU

                oimpPTU.CalculoReglamento113SinSubsEmp_(SueldoBasePTU)

                Factor = oimpPTU.ISPT - oimpIndiv.ISPT
                If SueldoDiarioPTU <> 0 Then
                    FactorDiario = Factor / SueldoDiarioPTU
                    IMP_IND = PTU * FactorDiario
                Else
                    IMP_IND = 0
                End If

            Else
                IMP_IND = 0
            End If


            ' Without a capture, the three parts are added before the floor at zero, so a negative
            ' part can offset the others. Example: 500 + (-200) + 0 gives 300.
            If PGR30("51B").Capturado Then
                PGR30("51B").Total = PGR30("51B").Cap1
            Else
                PGR30("51B").Total = IMP_SP + IMP_PTU + IMP_IND
                If PGR30("51B").Total < 0 Then
                    PGR30("51B").Total = 0
                End If
            End If

            'SONORA
            If mPERIODO.IsEspecial And (mPERIODO.IsEspecial2 = False) Then
                PGR30("51A").Total = 0
                PGR30("51").Total = 0
                PGR30("IMP1").Total = 0
                PGR30("CRED").Total = 0
            End If
            '/SONORA


        Catch ex As Exception
            ' Any totals written before the error keep their values.
            MessageBox.Show("CLS_LORROREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C to the tax on overtime pay (PGR3), charged at the effective tax rate of one month's
    ''' salary. When 51C is captured, the first nonzero slot among Cap1, Cap2 and Cap3 is used, or
    ''' zero if all three are zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim TOTAL2 As Double
        Dim DiasMes As Integer
        Dim ISR_Porc As Double = 0
        Dim Sueldo, Base As Double
        Dim oISPT As New CLS_IMPUESTOS
        Try
            With CType(mCONCEPTOS("51C"), CLS_CONCEPTO)
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The month is the calendar month of the period's start date, so February
                    ' gives a smaller monthly salary. Example: 300 a day times 31 days gives 9300.
                    DiasMes = DateTime.DaysInMonth _
                      (Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Sueldo = mTRABAJADOR.SueldoDiario * DiasMes

                    oISPT.CalculoReglamento113SinSubsEmp_(Sueldo)

                    ' This is the effective tax rate of a full month's salary. For example, a tax
                    ' of 1500 on 15000 gives 0.10. A zero salary leaves the rate at zero.
                    If Sueldo <> 0 Then
                        ISR_Porc = oISPT.ISPT / Sueldo
                    End If

                    Base = mCONCEPTOS("PGR3").Total 'PAGOS HORAS EXTRAS

                    ' A negative overtime base gives a negative tax. Its absolute value then goes
                    ' to concept 800 and 51C stays at zero. Example: a base of -1000 at a rate of
                    ' 0.1 puts 100 in 800.
                    TOTAL2 = Base * ISR_Porc
                    If TOTAL2 < 0 Then 'SI EL SUELDO ES NEG., EL IMPORTE DEBERA APARECER POSITIVO...
                        mCONCEPTOS("800").Total = TOTAL2 * -1
                        .Total = 0
                    Else
                        .Total = TOTAL2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D. A positive Cap1 goes to the 590Z total, and a
    ''' negative Cap1 goes to the 890Z total as a positive amount. These assignments replace the
    ''' existing totals rather than add to them.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS("51D")

            If oConcepto.Capturado Then

                If oConcepto.Cap1 <> 0 Then

                    If oConcepto.Cap1 < 0 Then
                        'Es Negativo, cargo el 51D normal al nuevo 890Z
                        mCONCEPTOS("890Z").Total = oConcepto.Cap1 * -1 'Agrego el Concepto 890Z
                    ElseIf oConcepto.Cap1 > 0 Then
                        'Es positivo cargo el 51D al nuevo 590Z
                        mCONCEPTOS("590Z").Total = oConcepto.Cap1 'Agrego el Concepto 590Z
                    End If

                End If

                ' The reset runs whenever 51D is captured, even when Cap1 is zero, so amounts in
                ' Cap2 or Cap3 alone are dropped without being moved. After the reset Capturado is
                ' false, so a second call changes nothing.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero slot among Cap1, Cap2 and Cap3 without checking Capturado. If all
    ''' three are zero, the existing 51B total is left untouched rather than set to zero.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C uses Cap1 (or zero) and stops there. Otherwise the installment comes from
    ''' each 51C balance. Example: Saldo 500 with Descuento 200 adds 200 and leaves a balance of
    ''' 300. Saldo 150 with Descuento 200 adds the whole 150 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Calculos As Double
        Dim oSaldos As CLS_SALDOS
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
                Exit Function
            End If
            ' With no balances at all, the 51C total keeps whatever value it already had.
            If mSALDOS Is Nothing Then
                Exit Function
            End If
            For Each oSaldos In mSALDOS
                If oSaldos.ClaveConcepto = "51C" Then
                    ' When the remainder is exactly zero, the whole balance is taken, which equals
                    ' the Descuento, and the remaining balance becomes 0.
                    Calculos = oSaldos.Saldo - oSaldos.Descuento
                    ' The total uses += so several 51C balances add together, but Saldo keeps only
                    ' the remainder of the last one. IIf evaluates both branches and returns an
                    ' Object, which is converted back to Double.
                    mCONCEPTOS("51C").Total += IIf(Calculos > 0, oSaldos.Descuento, oSaldos.Saldo)
                    mCONCEPTOS("51C").Saldo = IIf(Calculos > 0, Calculos, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero-slot rule as d_51B_AJUSTE_ISPT_, also without a Capturado
    ''' check. If all slots are zero, the 51E total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                'Aquii verificamos si se capturo
                If .Item("51E").Cap1 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 51B takes Cap1, even when Cap1 is zero; otherwise the existing total is kept.
    ''' Exento and Gravado are zeroed in every case.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                End If

                mCONCEPTOS("51B").Exento = 0
                mCONCEPTOS("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C: a captured Cap1 replaces the total, and its exempt and taxable parts
    ''' are always zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                End If

                mCONCEPTOS("51C").Exento = 0
                mCONCEPTOS("51C").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If d_51D_AjusteAnualIspt has already run in this pass, Capturado is false here, so the 51D
    ''' total stays at the zero that method set.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                End If

                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-or-keep pattern for 51E, and its exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
                End If

                mCONCEPTOS("51E").Exento = 0
                mCONCEPTOS("51E").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Withholds a flat 10% of the 01A total, with no capture check. Example: 10000 gives 1000, and
    ''' a negative 01A gives a negative withholding.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oETrab As CLS_TRABAJADORc, oEPeriodo As CLS_PERIODO, oCConceptos As CLS_COLLECTION_CONCEPTOS, _
        oCONCEPTOSanuales As CLS_COLLECTION_CONCEPTOS

        Try

            oETrab = mTRABAJADOR
            oCConceptos = mCONCEPTOS
            oEPeriodo = mPERIODO
            oCONCEPTOSanuales = mANUALES

            ' ISR HONORARIOS
            With mCONCEPTOS

                Dim Sueldo As Double = .Item("01A").Total
                Dim Total As Double = Sueldo * 0.1
                .Item("51G").Total = Total

            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-or-keep pattern for 51H, and its exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    mCONCEPTOS("51H").Total = mCONCEPTOS("51H").Cap1
                End If

                mCONCEPTOS("51H").Exento = 0
                mCONCEPTOS("51H").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep pattern for 51I, and its exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    mCONCEPTOS("51I").Total = mCONCEPTOS("51I").Cap1
                End If

                mCONCEPTOS("51I").Exento = 0
                mCONCEPTOS("51I").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51J is 16% of the 01A total, stored as a negative amount. Example: 10000
    ''' gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    mCONCEPTOS("51J").Total = mCONCEPTOS("51J").Cap1
                Else
                    mCONCEPTOS("51J").Total = mCONCEPTOS("01A").Total * 0.16 * -1
                End If

                mCONCEPTOS("51J").Exento = 0
                mCONCEPTOS("51J").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Depends on the 51J total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first in the same pass.
    ''' Otherwise a stale 51J total is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    mCONCEPTOS("51F").Total = mCONCEPTOS("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped, so the negative 51J becomes a
                    ' positive amount here. Example: -1600 gives about 1066.67.
                    mCONCEPTOS("51F").Total = mCONCEPTOS("51J").Total / 3 * 2 * -1
                End If

                mCONCEPTOS("51F").Exento = 0
                mCONCEPTOS("51F").Gravado = 0


            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
