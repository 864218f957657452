' Holds payroll formulas, one per concept code. Each formula reads and updates entries in the
' shared concept collection passed to it, using the worker, the period, the monthly accumulations
' in the annual collection and the global parameters in gPARAMS02. When a concept has values in
' Cap1, Cap2 or Cap3, those values generally replace the calculated amount, and the first nonzero
' one in that order wins. Earnings formulas add their taxable part into "PGR1", and the d_51 tax
' formulas then read "PGR1", so any earning that belongs in the tax base has to be computed before
' them. No formula returns a value: results live only in the collection, and any exception is
' caught and shown in a MessageBox tagged with the formula's name.
Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' If concept 43 is captured, its Total is taken from the captures and the formula stops.
    ''' Otherwise its Total is the annual accumulation of concept 54 minus half of concept 71's
    ''' current Total. For example, with an accumulation of 10,000 and 71 at 800, the result is
    ''' 10,000 - 400 = 9,600.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("43")

            'Si ya esta capturada no se calcula 
            If oConcepto.Capturado Then
                ' Cap1 takes priority over Cap2, and Cap2 over Cap3. A captured concept whose
                ' three captures are all zero ends at 0, and Exit Function keeps the derived
                ' formula below from overwriting the manual value.
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
                Exit Function
            End If

            'OBTENER FONDO DE AHORRO ACUMULADO AL MES PASADO
            oConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same capture rule and the same 54/71 formula as p_43, but to concept 43A. Unless
    ''' one of them is captured, both concepts therefore end with the same derived amount.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("43A")

            'Si ya esta capturada no se calcula 
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
                Exit Function
            End If

            'OBTENER FONDO DE AHORRO ACUMULADO AL MES PASADO
            oConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)


        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z and then zeroes the three sources, so their amounts
    ''' appear only once, under 44Z. 44Z itself gets Exento and Gravado set to 0 and adds nothing to
    ''' PGR1 or EXEN.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' For a captured 44Z whose three captures are all zero, no branch assigns
                ' anything, so its Total keeps whatever value it already had.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 1,200, 44A = 1,200 and 28 = 300 give 44Z = 2,700.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Zeroing has to come after the sum, or 44Z would always total 0. It runs whether
                ' or not 44Z was captured.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher amount for concept 45, caps it at a monthly limit, rounds it to whole
    ''' units and splits it into an exempt part and a taxable part. The exempt part goes to EX49 and
    ''' EXEN, and the taxable remainder goes to PGR1.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DiasTrabajador As Integer
        Dim mSalarioMinimo As Double
        Dim mSalarioMinimoMes As Double
        Dim mValesDespensaDiaria As Double
        Dim mValesDespensaDiariaExento As Double
        Dim mValesDespensaPorcentaje As Double
        Dim mPeriodo_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mPeriodo_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            With mCONCEPTOS

                ' The day count is DVIG + DVAC + 02. CInt rounds to the nearest integer and sends
                ' a half to the even neighbour, so 14.5 becomes 14 and 15.5 becomes 16.
                DiasTrabajador = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("02").Total)
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR_, mPeriodo_)
                ' Monthly cap is the GetSalarioMinimo_ value times 15.2, rounded to a whole
                ' number. For example, 100 gives 1,520.
                mSalarioMinimoMes = mSalarioMinimo * 15.2
                mSalarioMinimoMes = Math.Round(mSalarioMinimoMes, 0)

                ' A captured 45 uses only Cap1, and Cap2 and Cap3 are ignored. The captured value
                ' still passes through the cap and the exempt split below.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        mValesDespensaDiaria = .Item("45").Cap1
                    Else
                        mValesDespensaDiaria = 0
                    End If
                Else
                    ' Only the first character of the trimmed worker type is checked. Any type not
                    ' starting with "S", including a blank one, takes the ValesDespensaCp
                    ' percentage.
                    If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mValesDespensaPorcentaje = gPARAMS02.ValesDespensaSp
                        ' The percentage is used directly as a multiplier. For example, a daily
                        ' salary of 300 over 15 days with 0.1 gives 450.
                        mValesDespensaDiaria = mTRABAJADOR_.SueldoDiario * DiasTrabajador * mValesDespensaPorcentaje
                    Else
                        mValesDespensaPorcentaje = gPARAMS02.ValesDespensaCp
                        mValesDespensaDiaria = mTRABAJADOR_.SueldoDiario * DiasTrabajador * mValesDespensaPorcentaje
                    End If
                End If

                ' The cap also applies to captured amounts.
                If mValesDespensaDiaria > mSalarioMinimoMes Then mValesDespensaDiaria = mSalarioMinimoMes

                ' Only a fraction strictly above .5 rounds up, so 450.5 becomes 450 and 450.51
                ' becomes 451.
                If mValesDespensaDiaria - Decimal.Truncate(mValesDespensaDiaria) > 0.5 Then
                    mValesDespensaDiaria = Decimal.Truncate(mValesDespensaDiaria) + 1
                Else
                    mValesDespensaDiaria = Decimal.Truncate(mValesDespensaDiaria)
                End If

                .Item("45").Total = mValesDespensaDiaria

                ' The exempt limit is the GetSalarioMinimo_ value times the day count, and the
                ' exempt part is the smaller of that limit and the total. For example, 100 × 15 =
                ' 1,500, so a total of 1,520 splits into 1,500 exempt and 20 taxable.
                mValesDespensaDiariaExento = mSalarioMinimo * DiasTrabajador
                mValesDespensaDiariaExento = CDbl(IIf(.Item("45").Total <= mValesDespensaDiariaExento, .Item("45").Total, mValesDespensaDiariaExento))
                .Item("EX49").Total = mValesDespensaDiariaExento
                ' EXEN and PGR1 are accumulated with +=, so running this formula twice for the
                ' same period without resetting them counts the amounts twice.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                .Item("45").Exento = mValesDespensaDiariaExento
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45A is a captured-only amount taken from Cap1. It is fully taxable, so all of it is
    ''' added to PGR1 and none to EXEN.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Resetting Total first means an uncaptured 45A contributes 0 instead of a Total
                ' left over from an earlier calculation.
                .Item("45A").Total = 0
                If .Item("45A").Capturado Then .Item("45A").Total = .Item("45A").Cap1
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the captures without checking Capturado. Cap1 is a day count paid at 40% of the daily
    ''' salary, Cap2 is a day count paid at the full daily salary, and Cap3 is a fixed amount. The
    ''' result is fully taxable and is added to PGR1.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Try

            With mCONCEPTOS
                oTrabajador = mTRABAJADOR
                If .Item("46").Cap1 <> 0 Then
                    ' Example: a daily salary of 300 and Cap1 = 3 give 300 × 0.4 × 3 = 360.
                    .Item("46").Total = oTrabajador.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = oTrabajador.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' When all three captures are zero, Total keeps its previous value, and that value
                ' is still added to PGR1.
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first nonzero capture, without checking Capturado, and adds it in full
    ''' to PGR1 as taxable. If all captures are zero, its existing Total is added unchanged.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Concept 56B follows the same pattern as concept 50: the first nonzero capture becomes Total,
    ''' and all of it is added to PGR1 as taxable. If every capture is zero, the existing Total is
    ''' kept and added.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    'REGLAMENTO 86 PTU
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes the tax attributed to concepts 31 and 31A when their Reglamento is 86, using a
        ' marginal rate. The taxable amount is spread to a monthly slice with nCotizado / 365 ×
        ' 30.4, and the tax on (monthly salary + slice) minus the tax on the salary alone, divided
        ' by the slice, gives a rate. That rate is applied to the whole taxable amount. Example: a
        ' daily salary of 300 gives Bases = 9,000, and nCotizado = 12,000 gives a slice of 999.45.
        ' If the tax difference is 200, the rate is about 0.2001 and the result is about 2,401.
        Dim Bases As Double
        Dim mISPT_1 As Double
        Dim mISPT As Double
        Dim ISPT_Trabajador_Normal As Double
        Dim ISPT_Trabajador_Anual As Double
        Dim nCotizado As Double
        Dim ISPT_Trabajador_DiaAgregado As Double
        Dim ISPT_vsDiario As Double
        Dim ISPT_Agregado_BaseDiario As Double
        Dim DiasDelMes As Integer

        ' Impuestos_AnualAgregado serves both the 31 and the 31A branch. Each branch calls
        ' CalculoReglamento113_ on it again before reading its ISPT.
        Dim Impuestos_Normal As New CLS_IMPUESTOS
        Dim Impuestos_Anual As New CLS_IMPUESTOS
        Dim Impuestos_AnualAgregado As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'NORMAL
                Bases = mTRABAJADOR.SueldoDiario * 30
                ISPT_Trabajador_Normal = 0
                ' The ISPT from this base calculation is the baseline subtracted in both branches,
                ' so this call must come before either branch.
                Impuestos_Normal.CalculoReglamento113_(Bases)
                'PTU REGLAMENTO
                If .Item("31").Reglamento = 86 Then
                    ' For 31, only the part above its exempt amount EX31 is used. For 31A, the
                    ' whole Total is used.
                    nCotizado = .Item("31").Total - .Item("EX31").Total
                    ISPT_Agregado_BaseDiario = nCotizado / 365 * 30.4
                    ISPT_Trabajador_DiaAgregado = Bases + ISPT_Agregado_BaseDiario
                    Impuestos_AnualAgregado.CalculoReglamento113_(ISPT_Trabajador_DiaAgregado)
                    'ISPT ANUAL X DIAS DEL MES
                    ISPT_vsDiario = Impuestos_AnualAgregado.ISPT - Impuestos_Normal.ISPT
                    ' A zero slice means nCotizado is zero. Skipping the division avoids a Double
                    ' 0/0, which would give NaN and spread it into 51B.
                    If ISPT_Agregado_BaseDiario <> 0 Then
                        'ISPT POR DIA
                        mISPT_1 = ISPT_vsDiario / ISPT_Agregado_BaseDiario
                        'ISPT DIAS X MES
                        ISPT_Trabajador_Normal = ISPT_Trabajador_Normal + (nCotizado * mISPT_1)
                    Else
                        ISPT_Trabajador_Normal = ISPT_Trabajador_Normal + 0
                    End If
                Else
                    ISPT_Trabajador_Normal = ISPT_Trabajador_Normal + 0
                End If
                'PTU REGLAMENTO
                If .Item("31A").Reglamento = 86 Then
                    ' No exempt amount is subtracted here, unlike the 31 branch.
                    nCotizado = .Item("31A").Total
                    'ISPT ANUAL X DIAS DEL MES TOMANDO COMO REFERENCIA BASES DEBIDO A LAS 365 DIAS
                    ISPT_Agregado_BaseDiario = nCotizado / 365 * 30.4
                    ISPT_Trabajador_DiaAgregado = Bases + ISPT_Agregado_BaseDiario
                    Impuestos_AnualAgregado.CalculoReglamento113_(ISPT_Trabajador_DiaAgregado)
                    'ISPT ANUAL X DIAS DEL MES
                    ISPT_vsDiario = Impuestos_AnualAgregado.ISPT - Impuestos_Normal.ISPT

                    If ISPT_Agregado_BaseDiario <> 0 Then
                        'ISPT POR DIA
                        mISPT_1 = ISPT_vsDiario / ISPT_Agregado_BaseDiario
                        'ISPT DIAS X MES
                        ISPT_Trabajador_Normal = ISPT_Trabajador_Normal + (nCotizado * mISPT_1)
                    Else
                        ISPT_Trabajador_Normal = ISPT_Trabajador_Normal + 0
                    End If
                Else
                    ISPT_Trabajador_Normal = ISPT_Trabajador_Normal + 0
                End If
                ' 51B is overwritten with the sum of both parts. It becomes 0 when neither concept
                ' has Reglamento 86.
                .Item("51B").Total = ISPT_Trabajador_Normal
                Exit Function
            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes tax and subsidy straight from the period's Tabla_Ispt over the current PGR1, with
    ''' no projection or accumulation. It then places the net amount in 51 when positive or in 51A
    ''' when negative, and finally applies captured overrides. Being Overridable, a derived class
    ''' can replace this rule.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mGravado As Double
        Dim mISPT As Double
        Dim mCREDITO As Double
        Dim m_80porciento As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo_ As CLS_PERIODO

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPeriodo_ = mPERIODO

            mGravado = mCONCEPTOS_.Item("PGR1").Total

            mISPT = 0
            mCREDITO = 0

            ' When PGR1 is zero or negative, IMP1 and CRED become 0. The net is then 0, which
            ' leaves 51 and 51A with their previous values.
            If mGravado > 0 Then
                mISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravado)
                mCREDITO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravado)
            End If

            mCONCEPTOS_.Item("IMP1").Total = mISPT
            mCONCEPTOS_.Item("CRED").Total = mCREDITO
            ' Example: IMP1 800 and CRED 200 give 51 = 600 and 51A = 0. IMP1 100 and CRED 250 give
            ' 51 = 0 and 51A = -150, kept negative.
            m_80porciento = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total

            If m_80porciento > 0 Then
                mCONCEPTOS_.Item("51").Total = m_80porciento
                mCONCEPTOS_.Item("51A").Total = 0
            ElseIf m_80porciento < 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = m_80porciento
            End If

            'SI ES CAPTURADO COMO POSITIVO
            If mCONCEPTOS_.Item("51").Capturado Then
                mCONCEPTOS_.Item("51A").Total = 0
                If mCONCEPTOS_.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                ElseIf mCONCEPTOS_.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap2
                ElseIf mCONCEPTOS_.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap3
                End If
            End If
            'SI ES CAPTURADO COMO NEGATIVO
            If mCONCEPTOS_.Item("51A").Capturado Then
                mCONCEPTOS_.Item("51").Total = 0
                If mCONCEPTOS_.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                ElseIf mCONCEPTOS_.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap2
                ElseIf mCONCEPTOS_.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ' *********************************************************************************
    ' CALCULO 
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Projects the period's taxable income to a monthly base, applies table 113 for tax and
        ' table 115 for subsidy, and converts both back to this period. At month end it instead
        ' uses the month's real accumulation and subtracts what was already charged. The net goes
        ' to 51 when positive or to 51A when negative.
        Dim mDias_LaboradosMes As Double 'CANTIDAD DE DIAS A PROYECTAR
        Dim mDias_Laborados As Double
        Dim mACUMULADO_Dias_Laborados As Double
        Dim mDias_Total As Double
        Dim m_BaseImpuestos As Double
        Dim m_BaseImpuestos_Anual As Double
        Dim m_ImpuestosSinSubsidio As Double
        Dim m_ImpuestosSinSubsidio_Cuota_fija As Double
        Dim m_ImpuestosSinSubsidio_Cuota_fija_anual As Double
        Dim mSUBSIDIO_Cuota_fija As Double

        Dim m_ImpuestoPorParte As Double
        Dim mImpuestoPorParte As Double

        Dim m_ImpuestosSinSubsidio_Proyectado As Double
        Dim m_80porciento As Double

        Dim mTABLA_IMPUESTOS2 As CLS_TABLAS_IMPUESTOS
        Dim mTABLA_IMPUESTOS3 As CLS_TABLAS_IMPUESTOS

        Dim mTABLA_IMPUESTOS5 As CLS_TABLAS_IMPUESTOS

        Dim mPeriodo_ As CLS_PERIODO

        Dim PorcentajeSubsidio As Double
        Dim PorcentajeImpuESTO As Double

        Dim m_ACM_80porciento As Double


        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPeriodo_ = mPERIODO
            mANUALES_ = mANUALES

            ' The projection length comes from the parameters. The example below assumes 30.4.
            mDias_LaboradosMes = gPARAMS02.DiasProyecta

            mDias_Laborados = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DPEND").Total _
                                + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("DIASC").Total _
                                + mCONCEPTOS_.Item("SEPD").Total

            mACUMULADO_Dias_Laborados = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual _
                                + mANUALES_.Item("DVAC").AcumuladoMensual

            mDias_Total = mDias_Laborados + mACUMULADO_Dias_Laborados

            If mCONCEPTOS_.Item("PGR1").Total > 0 Then

                'BASE
                If mPeriodo_.IsMesFin Then
                    m_BaseImpuestos = IIf(mDias_Laborados > 0, mANUALES_.Item("PGR1").AcumuladoMensual + mCONCEPTOS_.Item("PGR1").Total, 0)
                Else
                    ' Example: PGR1_anterior 0, PGR1 4,500, 15 days and 30.4 projected days give a
                    ' base of 4,500 / 15 × 30.4 = 9,120.
                    m_BaseImpuestos = IIf(mDias_Laborados > 0, (mTRABAJADOR_.PGR1_anterior + mCONCEPTOS_.Item("PGR1").Total) / mDias_Laborados * mDias_LaboradosMes, 0)
                End If


                ' The PGR1 captures are checked without Capturado. A nonzero capture replaces both
                ' PGR1 and the base, even at month end, where the base then stops including the
                ' accumulated amount.
                If mCONCEPTOS_.Item("PGR1").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap1
                    m_BaseImpuestos = mCONCEPTOS_.Item("PGR1").Total
                ElseIf mCONCEPTOS_.Item("PGR1").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap2
                    m_BaseImpuestos = mCONCEPTOS_.Item("PGR1").Total
                ElseIf mCONCEPTOS_.Item("PGR1").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap3
                    m_BaseImpuestos = mCONCEPTOS_.Item("PGR1").Total
                End If

                'TABLA DE IMPUESTOS 2006
                mTABLA_IMPUESTOS2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(m_BaseImpuestos)
                mTABLA_IMPUESTOS3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(m_BaseImpuestos)
                mTABLA_IMPUESTOS5 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(m_BaseImpuestos)

                'TABLA DE IMPUESTOS
                m_ImpuestosSinSubsidio = mTABLA_IMPUESTOS2.LimiteInferior
                ' Tax is (base - LimiteInferior) × Excedente / 100 + CuotaFija from the table 113
                ' row chosen for the base. Example: for the 9,120 base, a row of 8,000 / 500 / 10
                ' gives 1,120 × 0.1 + 500 = 612.
                m_ImpuestosSinSubsidio_Cuota_fija = mTABLA_IMPUESTOS2.CuotaFija
                PorcentajeImpuESTO = mTABLA_IMPUESTOS2.Excedente / 100

                m_ImpuestoPorParte = (m_BaseImpuestos - m_ImpuestosSinSubsidio) * PorcentajeImpuESTO

                m_ImpuestosSinSubsidio_Proyectado = m_ImpuestoPorParte + m_ImpuestosSinSubsidio_Cuota_fija



                ' At month end the tax is for the full month, so IMP1 already accumulated this
                ' month is subtracted.
                If mPeriodo_.IsMesFin Then
                    'RESTAR LO QUE YA SE PAGO 
                    m_ImpuestosSinSubsidio_Proyectado -= mANUALES_.Item("IMP1").AcumuladoMensual
                Else
                    ' Away from month end the projected tax is scaled back to the days actually
                    ' worked. Example: 612 / 30.4 × 15 ≈ 301.97.
                    mImpuestoPorParte = m_ImpuestosSinSubsidio_Proyectado / mDias_LaboradosMes * mDias_Laborados
                    m_ImpuestosSinSubsidio_Proyectado = mImpuestoPorParte
                End If

                mCONCEPTOS_.Item("IMP1").Total = m_ImpuestosSinSubsidio_Proyectado

                ' A captured IMP1 replaces the calculated tax. An all-zero capture keeps the
                ' calculated value.
                If mCONCEPTOS_.Item("IMP1").Capturado Then
                    If mCONCEPTOS_.Item("IMP1").Cap1 <> 0 Then
                        mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
                    ElseIf mCONCEPTOS_.Item("IMP1").Cap2 <> 0 Then
                        mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap2
                    ElseIf mCONCEPTOS_.Item("IMP1").Cap3 <> 0 Then
                        mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap3
                    End If
                End If

                'SUBSIDIO
                mCONCEPTOS_.Item("SUBS").Total = 0

                ' Subsidy takes only the CuotaFija of the table 115 row and follows the same
                ' month-end and proration rule as the tax.
                mSUBSIDIO_Cuota_fija = mTABLA_IMPUESTOS5.CuotaFija

                If mPeriodo_.IsMesFin Then
                    mSUBSIDIO_Cuota_fija = mSUBSIDIO_Cuota_fija - mANUALES_.Item("CRED").AcumuladoMensual
                Else
                    mSUBSIDIO_Cuota_fija = mSUBSIDIO_Cuota_fija / mDias_LaboradosMes * mDias_Laborados
                End If
                mCONCEPTOS_.Item("CRED").Total = mSUBSIDIO_Cuota_fija

                ' CRED captures override without checking Capturado.
                If mCONCEPTOS_.Item("CRED").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
                ElseIf mCONCEPTOS_.Item("CRED").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap2
                ElseIf mCONCEPTOS_.Item("CRED").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap3
                End If

            Else
                ' PGR1 at or below zero clears tax, subsidy and credit, so the net below is 0.
                mCONCEPTOS_.Item("IMP1").Total = 0
                mCONCEPTOS_.Item("SUBS").Total = 0
                mCONCEPTOS_.Item("CRED").Total = 0
            End If

            ' I80% = DF39-DG39
            m_80porciento = mCONCEPTOS_.Item("IMP1").Total - (mCONCEPTOS_.Item("SUBS").Total + mCONCEPTOS_.Item("CRED").Total)

            If m_80porciento > 0 Then
                mCONCEPTOS_.Item("51").Total = m_80porciento
                mCONCEPTOS_.Item("51A").Total = 0
            ElseIf m_80porciento < 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = m_80porciento
            End If

            ' At month end a negative 51A is rescaled by the total days worked, current plus
            ' accumulated. Example: -300 with 30 total days and 30.4 projected days gives about
            ' -296.05.
            If mPeriodo_.IsMesFin And mCONCEPTOS_.Item("51A").Total < 0 Then mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Total / mDias_LaboradosMes * mDias_Total

            'SI ES CAPTURADO COMO POSITIVO
            If mCONCEPTOS_.Item("51").Capturado Then
                mCONCEPTOS_.Item("51A").Total = 0
                If mCONCEPTOS_.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                ElseIf mCONCEPTOS_.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap2
                ElseIf mCONCEPTOS_.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap3
                End If
            End If
            'SI ES CAPTURADO COMO NEGATIVO
            If mCONCEPTOS_.Item("51A").Capturado Then
                mCONCEPTOS_.Item("51").Total = 0
                If mCONCEPTOS_.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                ElseIf mCONCEPTOS_.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap2
                ElseIf mCONCEPTOS_.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the month's tax evenly over the pay sequences still left. The month's base is the
    ''' current PGR1 repeated for each remaining sequence plus what PGR1 accumulated this month. Tax
    ''' from table 113 and subsidy from table 115 are computed on that base, reduced by what was
    ''' already charged, and divided by the remaining sequences. Example: sequence 2 of 4 leaves 3;
    ''' PGR1 3,000 and 2,800 accumulated give 11,800; a month tax of 1,000 with 200 charged gives
    ''' 800 / 3 ≈ 266.67.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim m_BaseImpuestos As Double
        Dim m_ImpuestosSinSubsidio As Double
        Dim m_ImpuestosSinSubsidio_Cuota_fija As Double
        Dim mSUBSIDIO_Cuota_fija As Double
        Dim m_80porciento As Double
        Dim mTABLA_IMPUESTOS2 As CLS_TABLAS_IMPUESTOS
        Dim mTABLA_IMPUESTOS3 As CLS_TABLAS_IMPUESTOS
        Dim mTABLA_IMPUESTOS5 As CLS_TABLAS_IMPUESTOS
        Dim mPeriodo_ As CLS_PERIODO
        Dim mSecuenciasRestantes As Integer
        Dim PorcentajeSubsidio As Double
        Dim PorcentajeImpuESTO As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPeriodo_ = mPERIODO
            mANUALES_ = mANUALES

            mSecuenciasRestantes = mPeriodo_.SecuenciasMes - mPeriodo_.SecuenciaActual + 1
            If mSecuenciasRestantes <= 0 Then mSecuenciasRestantes = 1

            ' A captured PGR1 uses Cap1 alone, even when it is zero, and that value becomes the
            ' base without any projection.
            If mCONCEPTOS_.Item("PGR1").Capturado Then
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap1
                m_BaseImpuestos = mCONCEPTOS_.Item("PGR1").Total
            Else
                m_BaseImpuestos = (mCONCEPTOS_.Item("PGR1").Total * mSecuenciasRestantes) + mANUALES_.Item("PGR1").AcumuladoMensual
            End If

            ' The check uses PGR1 after any capture, so a zero Cap1 sends the formula to the
            ' zeroing branch.
            If mCONCEPTOS_.Item("PGR1").Total > 0 Then
                'TABLA DE IMPUESTOS 2006
                mTABLA_IMPUESTOS2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(m_BaseImpuestos)
                mTABLA_IMPUESTOS3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(m_BaseImpuestos)
                mTABLA_IMPUESTOS5 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(m_BaseImpuestos)

                'TABLA DE IMPUESTOS
                If mCONCEPTOS_.Item("IMP1").Capturado Then
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
                Else
                    m_ImpuestosSinSubsidio = mTABLA_IMPUESTOS2.LimiteInferior
                    m_ImpuestosSinSubsidio_Cuota_fija = mTABLA_IMPUESTOS2.CuotaFija
                    PorcentajeImpuESTO = mTABLA_IMPUESTOS2.Excedente / 100
                    m_ImpuestosSinSubsidio = (m_BaseImpuestos - m_ImpuestosSinSubsidio) * PorcentajeImpuESTO + m_ImpuestosSinSubsidio_Cuota_fija
                    mCONCEPTOS_.Item("IMP1").Total = m_ImpuestosSinSubsidio - mANUALES_.Item("IMP1").AcumuladoMensual
                End If
                'SUBSIDIO
                If mCONCEPTOS_.Item("CRED").Capturado Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
                Else
                    mSUBSIDIO_Cuota_fija = mTABLA_IMPUESTOS5.CuotaFija
                    mCONCEPTOS_.Item("CRED").Total = mSUBSIDIO_Cuota_fija - mANUALES_.Item("CRED").AcumuladoMensual
                End If

                mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Total / mSecuenciasRestantes
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Total / mSecuenciasRestantes

            Else
                ' SUBS is cleared only in this branch, and the net below ignores SUBS.
                mCONCEPTOS_.Item("IMP1").Total = 0
                mCONCEPTOS_.Item("CRED").Total = 0
                mCONCEPTOS_.Item("SUBS").Total = 0
            End If

            ' I80% = DF39-DG39
            m_80porciento = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total

            If m_80porciento > 0 Then
                mCONCEPTOS_.Item("51").Total = m_80porciento
                mCONCEPTOS_.Item("51A").Total = 0
            ElseIf m_80porciento < 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = m_80porciento
            End If

            'SI ES CAPTURADO COMO POSITIVO
            If mCONCEPTOS_.Item("51").Capturado Then
                If mCONCEPTOS_.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                ElseIf mCONCEPTOS_.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap2
                ElseIf mCONCEPTOS_.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap3
                End If
                mCONCEPTOS_.Item("51A").Total = 0
            End If
            'SI ES CAPTURADO COMO NEGATIVO
            If mCONCEPTOS_.Item("51A").Capturado Then
                If mCONCEPTOS_.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                ElseIf mCONCEPTOS_.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap2
                ElseIf mCONCEPTOS_.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap3
                End If
                mCONCEPTOS_.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
