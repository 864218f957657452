' Computes the perception concepts of one payroll calculation, each method handling a single
' concept code: it sets its Total, Exento and Gravado and, for most codes, adds the taxable part
' to one of the running totals PGR1, PGR2 or PGR3. Amounts come from captured values (Cap1, Cap2,
' Cap3), from the worker's SueldoDiario, from day-count entries of the same collection, or from
' rates in gPARAMS02. Methods mutate the shared mCONCEPTOS collection in place, and several use
' "+=" on the PGR, EX and EXEN entries, so each should run once per calculation, after the
' day-count entries it reads have been filled. Any exception is shown in a MessageBox and
' swallowed, so updates made before the failure stay in the collection.
#Region "Imports"

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports PROCNASA.MNOMINA.CONCEPTOS.FORMULAS
Imports LORVAVEX.ESPIRIT.MNOMINA.FORMULAS
Imports LORVAVEX.ESPIRIT.CONCEPTOS_PERCEPCIONES
Imports LORVAVEX.ESPIRIT.MNOMINA.CONCEPTOS_PERCEPCIONES.CLASES_FISCLES
#End Region
Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 23A is fully taxable. When captured, Cap1 is the amount. Otherwise Total keeps
    ''' whatever value the entry already holds, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If
                ' PGR1 is a running sum shared with other methods, so calling this twice adds 23A
                ' twice.
                .Item("PGR1").Total += .Item("23A").Total

                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 24 takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. If
    ''' all three are zero, Total is left unchanged and that prior value goes into PGR1. The whole
    ''' Total is taxable.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 25 is computed only when captured. Cap1 counts days and Cap2 is a direct amount.
    ''' Nothing is touched, including PGR1, when the entry is not captured.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("25").Capturado Then
                    If .Item("25").Cap1 <> 0 Then
                        ' Cap1 is a day count priced at the daily salary: Cap1 = 3 with
                        ' SueldoDiario = 250 gives Total 750. Cap2 is consulted only when Cap1 is
                        ' zero.
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    End If
                    .Item("PGR1").Total += .Item("25").Total
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 26 is fully exempt and is not added to any PGR total. When not captured, its
    ''' existing Total is kept.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                ' Exento takes the whole Total and Gravado is fixed at 0, the reverse of the
                ' taxable concepts above.
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 27 is fully exempt and is not added to a PGR total.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                ' Resetting Total first makes an uncaptured 27 come out as 0 instead of carrying a
                ' previous value.
                .Item("27").Total = 0

                If .Item("27").Capturado Then .Item("27").Total = .Item("27").Cap1

                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 28 uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept 24, with no
    ''' Capturado check, and adds the fully taxable Total to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 29 follows the same Cap1, Cap2, Cap3 precedence and PGR1 accumulation as 24 and 28.
    ''' With all three captures at zero, the previous Total is reused.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 29A is fully taxable. When captured, Cap1 is the amount, and the Total is added to
    ''' PGR1 either way.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If
                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 30 is split into an exempt part, written to EX30, and a taxable excess, added to
    ''' PGR2. The exempt limit is 30 times gPARAMS02.SalarioMinimoZona, less what mANUALES already
    ''' holds as the year's EX30 accumulation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TopeExentoZona As Double

        Try
            ' When captured, Cap2 is a direct amount that wins over Cap1, and Cap1 counts days at
            ' SueldoDiario. Both trailing branches yield 0.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                ElseIf mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = 0
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as a day count: Cap1 = 15 with
                ' SueldoDiario = 200 gives 3000.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'SALARIO MINIMO
            TopeExentoZona = gPARAMS02.SalarioMinimoZona * 30

            ' The limit and the annual accumulation are compared through their string forms, so
            ' only an exact textual match is treated as the limit being used up. Otherwise the
            ' remaining room is limit minus accumulation, which can be negative.
            If CStr(TopeExentoZona) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                TopeExentoZona = 0
            Else
                TopeExentoZona = TopeExentoZona - mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A remaining limit of zero or less becomes 0.01, so at least one cent is treated as
            ' exempt. For example, Total 500 then gives Exento 0.01 and Gravado 499.99.
            TopeExentoZona = IIf(TopeExentoZona <= 0, 0.01, TopeExentoZona)

            ' Worked case: SalarioMinimoZona 100 gives a limit of 3000. With 1200 already
            ' accumulated, 1800 remains, and a Total of 2500 yields EX30 1800, PGR2 += 700, Exento
            ' 1800 and Gravado 700.
            If mCONCEPTOS.Item("30").Total > TopeExentoZona Then
                mCONCEPTOS.Item("EX30").Total = TopeExentoZona
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = TopeExentoZona
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' At or below the limit, everything is exempt. The PGR2 addition on the next line
                ' is then always 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 31 is split against a fixed exempt limit of 15 times gPARAMS02.UMA_Diario. The
    ''' exempt part goes to EX31 and the excess is added to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

        Try
            With mCONCEPTOS
                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, or 0 if none
                ' is set. When not captured, the existing Total is split as is.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The limit does not consult any annual accumulation, unlike concept 30: with
                ' UMA_Diario 100 it is always 1500 per call.
                Dim TopeExentoZona As Double = gPARAMS02.UMA_Diario * 15

                ' Worked case: Total 2000 against a limit of 1500 gives EX31 1500, PGR3 += 500,
                ' Exento 1500 and Gravado 500. A Total of 1000 would be fully exempt and add 0 to
                ' PGR3.
                If .Item("31").Total > TopeExentoZona Then
                    .Item("EX31").Total = TopeExentoZona
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = TopeExentoZona
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works on entry 31A, which p_31A_GRATIFICACION_ESPECIAL also writes. Whichever of the two
    ''' runs later sets the final Total, Exento and Gravado, and each adds its Total to a different
    ''' PGR sum.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' A non-zero Cap3 is taken as the amount. Otherwise Cap1 is multiplied by
                    ' Cap2, so a zero in either one gives 0.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                ' This adds to PGR2, while the other 31A method adds to PGR1.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Treats 31A as a single captured amount in Cap1, fully taxable, and accumulates it into PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32B is fully taxable and is added to PGR2. Cap1 takes precedence over Cap2, and Cap3
    ''' is not consulted.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Only a captured entry is recomputed. An uncaptured 32B keeps its existing Total,
                ' which is still added to PGR2.
                If mCONCEPTOS.Item("32B").Capturado Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 40 is either a captured amount or SueldoDiario times the payable days times a rate
    ''' chosen by CategoriaFactor. It reads day entries of mCONCEPTOS and, in some periods, monthly
    ''' accumulations in mANUALES.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim dblFactor As Double = 1.16
            Dim iCompensados As Integer
            Dim iSolicitados As Integer
            Dim SalarioBase As Double
            Dim DiasParaPagar As Double
            Dim SalarioMensualPagar As Double
            Dim dblUMA As Double = gPARAMS02.UMA_Diario

            Dim PrPuntual As Double
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("40")

            ' In a period whose Categoria starts with "Q" and that ends the month, the rate is set
            ' to 0. The compensated and requested day counts still come from the monthly
            ' accumulations, but with a zero rate an uncaptured 40 always totals 0 in such
            ' periods.
            If Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin Then
                PrPuntual = 0
                iCompensados = 0
                iSolicitados = 0
                iCompensados = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                iCompensados = iCompensados - mANUALES("DINCAP").AcumuladoMensual
                iSolicitados = mANUALES("DAUS").AcumuladoMensual
            Else
                iCompensados = 0
                iSolicitados = 0
                ' In all other periods the compensated and requested adjustments are zero. The
                ' rate is PremioPuntualidadCp for category "C" and PremioPuntualidadSp for any
                ' other value.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    PrPuntual = gPARAMS02.PremioPuntualidadCp
                Else
                    PrPuntual = gPARAMS02.PremioPuntualidadSp
                End If
            End If

            ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is the amount and none of
            ' the day logic applies.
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
                ' Payable days are the worked, vacation, pending and DIASC days, minus incapacity
                ' and each of the absence-type entries subtracted one by one below.
                DiasParaPagar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DINCAP").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASF").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASJ").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASM").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIAST").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASP").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASR").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASS").Total
                DiasParaPagar = DiasParaPagar - mCONCEPTOS.Item("DIASX").Total

                ' Adds compensated days and removes requested ones; both are zero outside the "Q"
                ' month-end case.
                DiasParaPagar = DiasParaPagar + (iCompensados - iSolicitados)

                ' Worked case: SueldoDiario 200 over 15 payable days gives a base of 3000, and a
                ' rate of 0.10 gives 300.
                SalarioBase = mTRABAJADOR.SueldoDiario * DiasParaPagar
                Concepto.Total = SalarioBase * PrPuntual
                ' Any DIASF or DIASS days cancel the premium entirely, whatever the computed
                ' amount.
                If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then
                    Concepto.Total = 0
                End If
            End If

            ' The premium is always fully taxable. Unlike most concepts here, it is not added to
            ' any PGR total.
            Concepto.Exento = 0
            Concepto.Gravado = Concepto.Total - Concepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 40A is fully taxable. Cap1 is the amount when captured, and the Total is added to
    ''' PGR1 whether captured or not.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If
                .Item("PGR1").Total += .Item("40A").Total
                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41 is a captured amount or, when not captured, payable days priced at
    ''' gPARAMS02.UMA_Diario rather than at the worker's salary, times a rate chosen by
    ''' CategoriaFactor. It is fully taxable and is not added to a PGR total.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim dblUMA As Double = gPARAMS02.UMA_Diario
            Dim SalarioBase As Double
            Dim DiasParaPagar As Double

            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("41")

            ' For a captured entry, Cap1, Cap2 and Cap3 are tried in that order, and 0 is used if
            ' all are zero.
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
                ' Only worked, pending and DIASC days count here. Vacation days (DVAC) are left
                ' out, unlike concept 40.
                DiasParaPagar = mCONCEPTOS.Item("DVIG").Total + _
                               mCONCEPTOS.Item("DPEND").Total + _
                               mCONCEPTOS.Item("DIASC").Total

                ' All absence-type entries, including DIASO and incapacity, are subtracted in one
                ' sum. No floor is applied to the result.
                DiasParaPagar = DiasParaPagar - (mCONCEPTOS.Item("DIASF").Total + _
                                                mCONCEPTOS.Item("DIASJ").Total + _
                                                mCONCEPTOS.Item("DIASM").Total + _
                                                mCONCEPTOS.Item("DIAST").Total + _
                                                mCONCEPTOS.Item("DIASP").Total + _
                                                mCONCEPTOS.Item("DIASR").Total + _
                                                mCONCEPTOS.Item("DIASS").Total + _
                                                mCONCEPTOS.Item("DIASX").Total + _
                                                mCONCEPTOS.Item("DIASO").Total + _
                                                mCONCEPTOS.Item("DINCAP").Total)

                ' Worked case: UMA_Diario 100 and 14 payable days give a base of 1400. A rate of
                ' 0.10 then gives 140.
                SalarioBase = dblUMA * DiasParaPagar

                ' Category "C", after trimming, uses PremioAsistenciaCp, and any other value uses
                ' PremioAsistenciaSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    Concepto.Total = (SalarioBase * gPARAMS02.PremioAsistenciaCp)
                Else
                    Concepto.Total = (SalarioBase * gPARAMS02.PremioAsistenciaSp)
                End If
            End If
            Concepto.Exento = 0
            Concepto.Gravado = Concepto.Total - Concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 42 comes from a captured amount or from a percentage of salary-based earnings. It is
    ''' then capped at a per-call ceiling derived from UMA_Diario and recorded as fully exempt, both
    ''' in EX42 and in the running EXEN total. MOD_CALCULO "F" zeroes the concept unless its
    ''' IsFiniquito flag is set.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal MOD_CALCULO As String)
        Dim FondoAhorro As Double
        Dim Categoria As String
        Dim dblUMA As Double
        Dim DiasAlMes As Integer
        Dim VacsPeriodo As Double = 0
        Dim DiasAuso As Double = 0
        Dim UnDia As Double
        Dim Porcentaje As Double

        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                dblUMA = gPARAMS02.UMA_Diario
                ' The ceiling is UMA_Diario × 30.4166 × 10 × 0.13 / 2. With UMA_Diario 100 this is
                ' 3041.66 × 10 × 0.13 / 2 = 1977.079.
                UnDia = dblUMA * 30.4166 * 10 * 0.13
                UnDia = UnDia / 2

                DiasAlMes = Periodo.Dias

                ' For a captured entry, only Cap1 is read as the amount; a zero Cap1 gives 0, and
                ' Cap2 and Cap3 are ignored.
                If mCONCEPTOS("42").Capturado Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        FondoAhorro = mCONCEPTOS("42").Total
                    Else
                        FondoAhorro = 0
                        mCONCEPTOS("42").Total = FondoAhorro
                    End If
                    ' In mode "F", an entry without IsFiniquito has all captures and its Total
                    ' zeroed and its Capturado flag cleared. A later run then takes the computed
                    ' branch instead.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        FondoAhorro = 0
                        mCONCEPTOS("42").Cap1 = FondoAhorro
                        mCONCEPTOS("42").Cap2 = FondoAhorro
                        mCONCEPTOS("42").Cap3 = FondoAhorro
                        mCONCEPTOS("42").Total = FondoAhorro
                        mCONCEPTOS("42").Capturado = False
                    End If
                    ' This Exento and Gravado are provisional, because both are rewritten after
                    ' the ceiling is applied below.
                    .Item("42").Exento = FondoAhorro
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                Else
                    Dim AcumulaIngsVig As Double

                    AcumulaIngsVig = .Item("DVIG").Total + _
                                     .Item("DVAC").Total + _
                                     .Item("SEPD").Total + _
                                     .Item("DFXV").Total

                    VacsPeriodo = .Item("DVAC").Total + _
                                  .Item("DIASC").Total + _
                                  .Item("DPEND").Total + _
                                  .Item("DDESC").Total + _
                                  .Item("SEPD").Total

                    DiasAuso = .Item("DAUS").Total

                    ' The days actually used are DNOM plus the vacation-type days in VacsPeriodo
                    ' minus DAUS. Negative results are floored to 0 on the next lines.
                    AcumulaIngsVig = .Item("DNOM").Total + VacsPeriodo - DiasAuso

                    If AcumulaIngsVig <= 0 Then
                        AcumulaIngsVig = 0
                    End If

                    ' TipoTrabajador starting with "S" selects FondoAhorroSp, and anything else
                    ' selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Porcentaje = gPARAMS02.FondoAhorroSp
                    Else
                        Porcentaje = gPARAMS02.FondoAhorroCp
                    End If

                    Dim total2 As Double
                    ' The base is salary for the counted days plus concept 14's Total, which must
                    ' already be computed. Worked case: SueldoDiario 200 × 14 days = 2800, plus 0
                    ' from concept 14, at 0.13 gives 364.
                    total2 = (Trabajador.SueldoDiario * AcumulaIngsVig) + .Item("14").Total

                    FondoAhorro = (total2) * Porcentaje
                    ' Cap1 is overwritten with the day count, so on this path it holds days rather
                    ' than a captured amount.
                    .Item("42").Cap1 = AcumulaIngsVig
                    .Item("42").Total = FondoAhorro

                    ' The same "F" check as the captured path, zeroing the computed amount and
                    ' clearing the captures.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        FondoAhorro = 0
                        mCONCEPTOS("42").Cap1 = FondoAhorro
                        mCONCEPTOS("42").Cap2 = FondoAhorro
                        mCONCEPTOS("42").Cap3 = FondoAhorro
                        mCONCEPTOS("42").Total = FondoAhorro
                        mCONCEPTOS("42").Capturado = False
                    End If


                End If

                ' The ceiling applies to both paths. For example, a computed 2500 with UMA_Diario
                ' 100 is cut to 1977.079.
                If FondoAhorro > UnDia Then
                    FondoAhorro = UnDia
                End If

                ' Total, EX42 and Exento all end equal to the capped amount, so Gravado is always
                ' 0 after this point.
                .Item("42").Total = FondoAhorro
                .Item("EX42").Total = FondoAhorro

                ' EXEN is a shared running total, so each call adds EX42 again.
                .Item("EXEN").Total += .Item("EX42").Total

                .Item("42").Exento = FondoAhorro
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


End Class
