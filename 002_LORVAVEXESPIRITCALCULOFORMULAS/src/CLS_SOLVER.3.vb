' Computes a group of payroll concepts for one worker and period by updating, in place, the
' CLS_CONCEPTO entries of the mCONCEPTOS collection, looked up by code strings such as "23", "30"
' or "42". Most methods take Total from the first non-zero capture field (Cap1, then Cap2, then
' Cap3) and then split it into Exento and Gravado. Several methods also add to shared accumulator
' entries (PGR1, PGR2, PGR3, EXEN) with +=, so each method must run once per calculation, after
' those accumulators are reset. Some formulas read other concepts' Total or AcumuladoAnual, or the
' global gPARAMS02 and GetSalarioMinimo_, so those values must already be filled in. Any exception
' is shown in a MessageBox and swallowed, which can leave a concept half updated.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO

#Region " PERCEPCIONES "

#Region " P_23_CompensacionF "
    ''' <summary>
    ''' Cap1 takes precedence over Cap2, and Cap3 is not checked. When both are zero, Total keeps
    ''' whatever value it already had, and that value is still added to PGR1. The whole amount is
    ''' gravado, for example Cap2=500 gives Total=500, PGR1+=500, Exento=0 and Gravado=500.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The order of tests sets the priority: if Cap1=100 and Cap2=300, Total becomes
                ' 100.
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                End If

                '----------

                .Item("PGR1").Total += .Item("23").Total

                '----------

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            ' The error is only displayed. Execution goes on to the caller, and the concept keeps
            ' any fields set before the failure.
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_24_LiderServicio "
    ''' <summary>
    ''' This uses the same first-non-zero rule as p_23, extended to Cap3. It adds the full Total to
    ''' PGR1 and treats it all as gravado.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' If Cap1, Cap2 and Cap3 are all zero, Total is not reset and its previous value
                ' flows into PGR1.
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                '----------

                .Item("PGR1").Total += .Item("24").Total

                '----------

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_24A_LiderCalidad "
    ''' <summary>
    ''' This repeats the Cap1/Cap2/Cap3 priority of p_24 for concept "24A". The full Total goes to
    ''' PGR1 and is fully gravado.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Because there is no final Else, a stale Total from an earlier run survives when
                ' all three captures are zero.
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                '----------

                .Item("PGR1").Total += .Item("24A").Total

                '----------

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_27_AyudaRenta "
    ''' <summary>
    ''' The amount comes from the first non-zero capture. It is added entirely to PGR1 and marked
    ''' fully gravado, with Exento fixed at 0.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                '----------

                .Item("PGR1").Total += .Item("27").Total

                '----------

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_29_Otras "
    ''' <summary>
    ''' This follows the same pattern as the other PGR1 concepts: first non-zero capture, full
    ''' amount to PGR1, and Exento=0.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                '----------

                .Item("PGR1").Total += .Item("29").Total

                '----------

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_30_Aguinaldo "
    ''' <summary>
    ''' Total and the exempt part of concept "30" are computed against a yearly exempt ceiling, and
    ''' the taxable part is added to PGR2. The method is Overridable, so a derived class can replace
    ''' this calculation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            ' When the concept is captured, Cap1 is a multiplier of SueldoDiario and Cap2 is a
            ' direct amount. When neither is set, Total is forced to 0. When it is not captured,
            ' Cap1 is always multiplied, so Cap1=0 gives 0.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    ' Example: Cap1=15 and SueldoDiario=400 give Total=6000.
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' The ceiling is the GetSalarioMinimo_ result times 30. For example, 200 gives 6000.
            Dim EX_AGUINALDO As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)


            ' The exemption already used this year (the EX30 annual accumulation in mANUALES) is
            ' subtracted. IIf then floors the result at 0, so with 6000 and an accumulation of
            ' 7000 the remaining exemption is 0 and not -1000.
            EX_AGUINALDO = EX_AGUINALDO - mANUALES.Item("EX30").AcumuladoAnual
            EX_AGUINALDO = IIf(EX_AGUINALDO < 0, 0, EX_AGUINALDO)

            ' Example with a remaining exemption of 5000: Total=8000 gives EX30=5000, PGR2+=3000,
            ' Exento=5000 and Gravado=3000.
            If mCONCEPTOS.Item("30").Total > EX_AGUINALDO Then
                mCONCEPTOS.Item("EX30").Total = EX_AGUINALDO
                '----------

                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                '----------

                mCONCEPTOS.Item("30").Exento = EX_AGUINALDO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When Total fits under the remaining exemption, it is fully exempt. EX30 equals
                ' Total, PGR2 gains 0 and Gravado is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                '----------

                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                '----------

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_31_PTU_PAGO "
    ''' <summary>
    ''' Splits concept "31" into an exempt part capped at the GetSalarioMinimo_ result times 15 and
    ''' a taxable part added to PGR3. No annual accumulation is subtracted here. mCON, mTRA and mPER
    ''' only hold the same references as the parameters.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPER As CLS_PERIODO = mPERIODO

        Try

            mCON = mCONCEPTOS

            ' Total is recomputed only when the concept is captured. Otherwise the Total already
            ' present in the collection is used as is.
            If mCONCEPTOS.Item("31").Capturado Then
                If mCONCEPTOS.Item("31").Cap1 <> 0 Then
                    mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap1
                ElseIf mCONCEPTOS.Item("31").Cap2 <> 0 Then
                    mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap2
                ElseIf mCONCEPTOS.Item("31").Cap3 <> 0 Then
                    mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap3
                Else
                    mCONCEPTOS.Item("31").Total = 0
                End If
            End If

            ' Example: a GetSalarioMinimo_ result of 200 gives an exempt ceiling of 3000.
            Dim EX_PTU As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            ' With a ceiling of 3000 and Total=5000: EX31=3000, PGR3+=2000, Exento=3000 and
            ' Gravado=2000. A Total of 2500 would be fully exempt and add 0 to PGR3.
            If mCONCEPTOS.Item("31").Total > EX_PTU Then
                mCONCEPTOS.Item("EX31").Total = EX_PTU
                '----------

                mCONCEPTOS.Item("PGR3").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)

                '----------

                mCONCEPTOS.Item("31").Exento = EX_PTU
                mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
            Else
                mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                '----------

                mCONCEPTOS.Item("PGR3").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)

                '----------

                mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_31A_CompensacionPtu "
    ''' <summary>
    ''' Same first-non-zero capture rule as the other PGR1 concepts. The full Total goes to PGR1 and
    ''' is fully gravado.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                '----------

                .Item("PGR1").Total += .Item("31A").Total

                '----------

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_31B_GarantiaPtu "
    ''' <summary>
    ''' This repeats the p_31A pattern for concept "31B": the full Total is added to PGR1 with no
    ''' exempt part.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                '----------

                .Item("PGR1").Total += .Item("31B").Total

                '----------

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_32B_GratificacionRetiro "
    ''' <summary>
    ''' Unlike the PGR1 concepts, this adds its full Total to PGR2. Total is recalculated only when
    ''' the concept is captured, and then only from Cap1 or Cap2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' When the concept is not captured, Total keeps its existing value, and that value
                ' is still accumulated into PGR2 and marked fully gravado.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                '----------

                .Item("PGR2").Total += .Item("32B").Total

                '----------

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region " MULTIPLES "
    '------------------------TERMINOS NUMERICOS

#Region " P_40_PremioPuntualidad "
    ''' <summary>
    ''' Concept "40" is either a captured amount or a percentage of the combined Totals of concepts
    ''' "01" and "02". Those two concepts must already be computed before this runs. It updates no
    ''' PGR or EXEN accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SMP As Double
        Dim BSP40 As Double

        Try

            SMP = gPARAMS02.SalarioMinimoDf
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("40")

            ' A captured concept with all three capture fields at zero ends with Total=0 and does
            ' not fall back to the formula.
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else

                ' Example: "01".Total=3000 and "02".Total=500 give a base of 3500.
                BSP40 = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total

                ' Only the first character of the trimmed worker type is tested. "C" selects
                ' PremioPuntualidadCp and any other value, including an empty type, selects
                ' PremioPuntualidadSp. With a base of 3500 and a rate of 0.1, Total=350.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    Concepto.Total = BSP40 * gPARAMS02.PremioPuntualidadCp
                Else
                    Concepto.Total = BSP40 * gPARAMS02.PremioPuntualidadSp
                End If
            End If

            ' The whole premium is gravado, whichever branch produced Total.
            Concepto.Exento = 0
            Concepto.Gravado = Concepto.Total - Concepto.Exento


        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_41_PremioAsistencia "
    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept "41", using the PremioAsistencia rates. It
    ''' depends on "01" and "02" being computed first and does not touch any accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SMP As Double
        Dim BSP41 As Double

        Try
            SMP = gPARAMS02.SalarioMinimoDf

            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("41")
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else

                BSP41 = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                ' A type starting with "C" uses the Cp rate and everything else uses the Sp rate.
                ' For example, a base of 3500 with a rate of 0.05 gives 175.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    Concepto.Total = BSP41 * gPARAMS02.PremioAsistenciaCp
                Else
                    Concepto.Total = BSP41 * gPARAMS02.PremioAsistenciaSp
                End If
            End If

            Concepto.Exento = 0
            Concepto.Gravado = Concepto.Total - Concepto.Exento


        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_42_FondoAhorroTrabajador "
    ''' <summary>
    ''' Computes concept "42" either from Cap1 or from the worker's daily salary times a rate over
    ''' the days in DVIG plus DVAC, capped by a ceiling derived from GetSalarioMinimo_. The computed
    ''' amount is fully exempt and is added to EXEN. The captured branch sets only Total, and leaves
    ''' EX42, EXEN, Exento and Gravado unchanged.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim DEFAG, e1, gr1 As Double
        Dim DIAG, DIAG_DEFAG As Integer
        Dim mPER As CLS_PERIODO = mPERIODO
        Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
        Dim ahc, bsfa As Double

        Try
            '////////////////////////////////////// DIAS DE FONDO DE AHORRO '//////////////////////////////////

            mCON = mCONCEPTOS

            ' In the captured branch only Cap1 counts. Cap2 and Cap3 are ignored, so any value
            ' captured there yields Total=0.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                Else
                    mCONCEPTOS.Item("42").Total = 0
                End If
            Else
                e1 = CDbl(GetSalarioMinimo_(mTRA, mPER))

                ' The ceiling is worked out from the GetSalarioMinimo_ result. For example,
                ' 200*30.4166*10*0.13 = 7908.316, which is halved to 3954.158.
                DEFAG = e1 * 30.4166 * 10 * 0.13
                DEFAG /= 2

                DIAG = mPER.Dias

                ' The DVIG and DVAC Totals are summed and then rounded by CInt, which uses
                ' banker's rounding. For example, 14.5 becomes 14 and 15.5 becomes 16.
                DIAG_DEFAG = CInt(mCON.Item("DVIG").Total + mCON.Item("DVAC").Total)

                ' The test here is on "S" (Sp rate, anything else Cp), the reverse of p_40 and
                ' p_41, which test on "C".
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ahc = gPARAMS02.FondoAhorroSp
                Else
                    ahc = gPARAMS02.FondoAhorroCp
                End If

                ' Example: SueldoDiario=500, 15 days and a rate of 0.13 give bsfa=975.
                bsfa = mTRA.SueldoDiario * DIAG_DEFAG * ahc

                ' With bsfa=975 and a ceiling of 3954.158, the uncapped amount is used. With
                ' SueldoDiario=5000, bsfa=9750 exceeds the ceiling, so the ceiling is prorated by
                ' DIAG_DEFAG/DIAG. With 15 of 15 days, that gives 3954.158.
                If bsfa <= DEFAG Then
                    gr1 = mTRA.SueldoDiario * ahc * DIAG_DEFAG
                Else
                    ' DEFAG is a Double, so a period with zero Dias produces a floating-point
                    ' infinity or NaN here rather than an exception.
                    gr1 = DEFAG / DIAG * DIAG_DEFAG
                End If

                ' The same amount is written to the concept and to its EX42 entry, so all of it
                ' counts as exempt.
                mCONCEPTOS.Item("42").Total = gr1
                mCONCEPTOS.Item("EX42").Total = gr1

                '----------

                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total

                '----------

                mCONCEPTOS.Item("42").Exento = gr1
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " p_42A_InteresesFondoAhorro "
    ''' <summary>
    ''' Concept "42A" is only ever filled from its capture fields. When it is not captured, Total is
    ''' left untouched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("42A")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            End If

            ' Exento and Gravado are both forced to 0 in every case, so this amount never enters
            ' the exempt/taxable split.
            Concepto.Exento = 0
            Concepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
#End Region


#Region " P_44_DevolucionFondoAhorroTrabajador "
    ''' <summary>
    ''' Uses the same capture-only rule as p_42A for concept "44": Total changes only when captured,
    ''' and Exento and Gravado are always reset to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("44")


            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            End If

            Concepto.Exento = 0
            Concepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_44A_DevolucionFondoAhorroEmpresa "
    ''' <summary>
    ''' For concept "44A", Total is set only when captured, and Exento and Gravado are left as they
    ''' were.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("44A")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
#End Region


#Region " P_43_LiquidacionFondoAhorroTrabajador "
    ''' <summary>
    ''' When the concept is not captured, Total is the annual accumulation of concept "54" minus
    ''' half of concept "71"'s Total. Concept "71" must therefore be computed before this method.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("43")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                ' Example: "54".AcumuladoAnual=12000 and "71".Total=800 give
                ' Total=12000-400=11600.
                Concepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
#End Region


#Region " P_43A_LiquidacionFondoAhorroEmpresa "
    ''' <summary>
    ''' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, reading concepts "54" and
    ''' "71", but writes the result to concept "43A". Neither method sets Exento or Gravado.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("43A")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                ' Example: an annual accumulation of 9000 for "54" and a "71" Total of 1000 give
                ' 8500.
                Concepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
#End Region


#End Region

End Class
