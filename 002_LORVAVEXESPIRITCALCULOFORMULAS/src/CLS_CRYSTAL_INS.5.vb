' Computes one worker's payroll concepts for a period by writing into the shared concepts
' collection. Each method sets a concept's Total, either from captured values (Cap1 to Cap3) when
' Capturado is set or from a formula otherwise, then splits it into Exento and Gravado. Fully
' taxable concepts add their whole Total to the running PGR1 or PGR2 totals with +=. Concepts 30
' and 31 add only the part above an exemption limit, taken from gPARAMS02 as a multiple of
' UMA_Diario or SalarioMinimoDf. Because of the +=, each method should run at most once per
' calculation, after PGR1 and PGR2 hold their starting values. No method assigns a return value,
' so each returns Nothing; errors are shown in a MessageBox and swallowed, which leaves any
' assignments already made in place.
Imports LORVAVEX.ESPIRIT.RECURSOSHUMANOS
Imports LORVAVEX.DATA.CONSULTAS
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "EXENTOS 2020"

    ''' <summary>
    ''' Total becomes the captured Cap1, or 0 when nothing was captured, and the whole amount is
    ''' booked as taxable and added to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' Resetting Total first makes an uncaptured concept contribute 0 to PGR1, instead
                ' of whatever Total held before the call.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then

                    .Item("27D").Total = .Item("27D").Cap1

                End If

                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            ' By this point the PGR1 addition may already have happened, and it is not undone.
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-or-zero, fully taxable, add-to-PGR1 pattern as p_27D_AYUDA_TRANSPORTE_, applied
    ''' to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("27E").Total = 0
                If .Item("27E").Capturado Then

                    .Item("27E").Total = .Item("27E").Cap1

                End If

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("28").Total = 0
                If .Item("28").Capturado Then

                    .Item("28").Total = .Item("28").Cap1

                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 29. p_29_OTRAS_PERCEPCIONES_
    ''' writes the same concept 29 and also adds it to PGR1, so a calculation that runs both counts
    ''' 29 twice in PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("29").Total = 0
                If .Item("29").Capturado Then

                    .Item("29").Total = .Item("29").Cap1

                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then

                    .Item("29B").Total = .Item("29B").Cap1

                End If

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Ignores Capturado and does not reset Total. It takes the first nonzero of Cap1, Cap2 and
    ''' Cap3. When all three are zero, Total keeps its prior value, and that value is still added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Total comes from Cap1 read as days times SueldoDiario, or from Cap2 read as an amount when
    ''' Cap1 is zero. The exempt share is limited to 30 daily units minus what mANUALES already
    ''' records under EX30 as exempt so far this year. Only the excess goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        'PAGO DE AGUINALDO DURANTE EL AÑO, CALCULA EXENTOS Y GRAVADOS

        Try


            With mCONCEPTOS

                ' Both branches use Cap1 as days times SueldoDiario when Cap1 is nonzero. The
                ' captured branch also accepts Cap2 as a direct amount, and gives 0 when both are
                ' zero.
                If .Item("30").Capturado Then

                    'SI CAPTURASTE ALGO
                    If .Item("30").Cap1 <> 0 Then

                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("30").Cap2 <> 0 Then

                        .Item("30").Total = .Item("30").Cap2

                    Else

                        .Item("30").Total = 0

                    End If

                Else
                    'EL AGUINALDO NO PUEDE SER MENOR AL MINIMO, ES POR ESO EL DOBLE CALCULO
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                End If

                ' The annual exemption ceiling is 30 times UMA_Diario or SalarioMinimoDf, chosen
                ' by the Exento_UMA flag. IIf evaluates both branches, so both parameters are read
                ' either way.
                Dim LORVAVEX_CARD_30 As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' When the ceiling and the accumulated exemption print identically, the remaining
                ' exemption is set to exactly 0 rather than a tiny floating-point remainder left
                ' by the subtraction.
                If CStr(LORVAVEX_CARD_30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    LORVAVEX_CARD_30 = 0
                Else
                    LORVAVEX_CARD_30 = LORVAVEX_CARD_30 - mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' If earlier payments already used more than the ceiling, the difference is
                ' negative and is clamped to 0 here. The whole payment then becomes taxable.
                LORVAVEX_CARD_30 = IIf(LORVAVEX_CARD_30 <= 0, 0, LORVAVEX_CARD_30)

                ' Example: UMA_Diario 100 gives a ceiling of 3000. With 1000 already accumulated,
                ' 2000 remains, so a Total of 5000 gives EX30 = 2000, Gravado = 3000 and PGR2 +=
                ' 3000. A Total of 1500 would be fully exempt.
                If .Item("30").Total > LORVAVEX_CARD_30 Then

                    .Item("EX30").Total = LORVAVEX_CARD_30
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = LORVAVEX_CARD_30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else

                    ' The whole payment fits under the remaining exemption, so the PGR2 line below
                    ' adds 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Pays the aguinaldo for this period only. A captured Cap1 is taken as the amount. Otherwise
    ''' the amount is built from the dias_aguinaldo of the dbTIPOSINTEGRACION row that matches the
    ''' worker's type and seniority, prorated by 365 and multiplied by the period's days and
    ''' SueldoDiario. The exempt limit is a flat 30 daily units per payment; neither mANUALES nor
    ''' PGR2 is used.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCollcionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJD As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPeriodoNom As CLS_PERIODO = mPERIODO

        Try

            'VARIABLES
            Dim DiasImportar As Double
            ' ExtraSep adds one day to the day count when set. Divisor holds dias_aguinaldo from
            ' the matched row.
            Dim ExtraSep As Integer
            Dim Divisor As Integer

            'EXENTO DEL AGUINALDO
            Dim Exento_30 As Double = IIf(mCollcionConceptos.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim UMA_30 As Double = Exento_30 * 30
            ' Dias is only used to test for a 31-day month when deciding ExtraSep.
            Dim Dias As Integer = Date.DaysInMonth(Year(mPeriodoNom.FechaInicial), Month(mPeriodoNom.FechaInicial))

            'CALCULO AUTOMATICO DE AGUINALDO DE ACUERDO A LOS DIAS TRANSCURRIDOS EN EL PERIODO
            'HACER OVERRIDE EN NOMINA/CIA-PERSONALIZADAS/TAB-BENEFICI/p_30_AGUINALDONOM_ AGUINALDO

            With mCollcionConceptos

                ' CALCULO POR FECHAS
                If .Item("30").Capturado Then


                    ' Here Cap1 is a money amount, unlike p_30_AGUINALDO_, where Cap1 counts days.
                    .Item("30").Total = .Item("30").Cap1

                    ' When Total equals UMA_30, the else branch runs and gives the same split: all
                    ' exempt, Gravado 0.
                    If UMA_30 > .Item("30").Total Then

                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0

                    Else

                        .Item("30").Exento = UMA_30
                        .Item("30").Gravado = .Item("30").Total - UMA_30

                    End If

                    ' EX30 mirrors the exempt part. The taxable part is left in Gravado and not
                    ' added to PGR2.
                    .Item("EX30").Total = .Item("30").Exento

                Else


                    ' AUTO CALCULO
                    '-------------------------------------------------------------------------------
                    ExtraSep = 0

                    ' The extra day applies only in a 31-day month, at month end, for a period
                    ' category starting with "Q", a worker type starting with "C", and when
                    ' PagoConfianza is enabled. And evaluates every operand, with no
                    ' short-circuit.
                    If Dias = 31 And Mid(mPeriodoNom.Categoria, 1, 1) = "Q" And mPeriodoNom.IsMesFin And Mid(mTRABAJD.TipoTrabajador.Trim, 1, 1) = "C" _
                            And gPARAMS02.PagoConfianza Then

                        ExtraSep = 1

                    End If

                    ' Completed years of service as of FechaFinal, plus one. Someone hired in
                    ' December and paid in January of the next year gets 1. The value must match
                    ' the antiguedad column of dbTIPOSINTEGRACION exactly, or no row is found.
                    Dim ANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim mROW As DataRow()
                    ' Single quotes in the worker type are doubled so the DataTable filter stays
                    ' valid. The seniority is compared as quoted text, so the column's stored
                    ' value must match exactly.
                    mROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")

                    ' When no row matches, DiasImportar stays 0. Total then becomes 0 and is fully
                    ' exempt.
                    If mROW.Length > 0 Then

                        Divisor = CInt(mROW(0).Item("dias_aguinaldo"))
                        ' The / operator yields a Double, so the fraction is kept. For example, 15
                        ' days gives 15/365 ≈ 0.041096 per day worked.
                        DiasImportar = Divisor / 365

                    End If

                    'CALCULO HASTA LA FECHA DE PAGO
                    .Item("30").Cap1 = DiasImportar
                    ' Cap1 has just been overwritten with the daily factor, so it no longer holds
                    ' a captured value. Example: factor 0.041096, DNOM 15, DPEND 0 and ExtraSep 1
                    ' give 16 days. At SueldoDiario 500 the Total is about 328.77, which is fully
                    ' exempt if UMA_30 is 3000.
                    .Item("30").Total = DiasImportar * (.Item("DNOM").Total + .Item("DPEND").Total + ExtraSep) * mTRABAJD.SueldoDiario


                    If UMA_30 > .Item("30").Total Then

                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0

                    Else

                        .Item("30").Exento = UMA_30
                        .Item("30").Gravado = .Item("30").Total - UMA_30

                    End If

                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Total is the first nonzero captured value. The exempt part is limited to 15 daily units per
    ''' payment, with no annual accumulation, and the excess is added to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCollcionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTrabajd As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPeriodoPago As CLS_PERIODO = mPERIODO

        Try


            ' When nothing is captured, Total keeps its prior value, and that value is still split
            ' and the excess added to PGR2.
            If mCollcionConceptos.Item("31").Capturado Then

                If mCollcionConceptos.Item("31").Cap1 <> 0 Then
                    mCollcionConceptos.Item("31").Total = mCollcionConceptos.Item("31").Cap1
                ElseIf mCollcionConceptos.Item("31").Cap2 <> 0 Then
                    mCollcionConceptos.Item("31").Total = mCollcionConceptos.Item("31").Cap2
                ElseIf mCollcionConceptos.Item("31").Cap3 <> 0 Then
                    mCollcionConceptos.Item("31").Total = mCollcionConceptos.Item("31").Cap3
                Else
                    mCollcionConceptos.Item("31").Total = 0
                End If

            End If

            'CALCULAR NO GRAVABLE
            Dim PTU_EXCENTO As Double = IIf(mCollcionConceptos.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' Example: UMA_Diario 100 gives a limit of 1500. A Total of 4000 gives EX31 = 1500,
            ' Gravado = 2500 and PGR2 += 2500. A Total of 1200 is fully exempt and adds 0.
            If mCollcionConceptos.Item("31").Total > PTU_EXCENTO Then

                mCollcionConceptos.Item("EX31").Total = PTU_EXCENTO
                mCollcionConceptos.Item("PGR2").Total += (mCollcionConceptos.Item("31").Total - mCollcionConceptos.Item("EX31").Total)

                mCollcionConceptos.Item("31").Exento = PTU_EXCENTO
                mCollcionConceptos.Item("31").Gravado = mCollcionConceptos.Item("31").Total - mCollcionConceptos.Item("31").Exento

            Else

                mCollcionConceptos.Item("EX31").Total = mCollcionConceptos.Item("31").Total
                mCollcionConceptos.Item("PGR2").Total += (mCollcionConceptos.Item("31").Total - mCollcionConceptos.Item("EX31").Total)

                mCollcionConceptos.Item("31").Exento = mCollcionConceptos.Item("31").Total
                mCollcionConceptos.Item("31").Gravado = mCollcionConceptos.Item("31").Total - mCollcionConceptos.Item("31").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 only when captured and otherwise leaves Total unchanged, then books it all as
    ''' taxable in PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1, or Cap2 when Cap1 is zero, or 0 when both are zero. It is fully taxable and
    ''' is added to PGR2 rather than PGR1. When not captured, the prior Total is used.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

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
    ''' A captured value is taken as given. Otherwise the amount depends on the worker's
    ''' CategoriaFactor: "C" uses the Cp or Cc parameters, any other value uses Sp or Sc. The
    ''' computed amount is capped at one daily unit per DNOM day. The result is fully taxable and is
    ''' not added to PGR1 or PGR2 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            'OBTENER EL IMPORTE DEL UMA O SALARIO MINIMO

            With mTRABAJADOR
                ' Tope and UMA_MIN_DIARIO always hold the same value. AplicaUma must equal "SI"
                ' exactly for the UMA to be used.
                Dim Tope As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA_MIN_DIARIO As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dias_Trabajados As Double = mCONCEPTOS.Item("DNOM").Total
                ' Example: a daily unit of 100 and DNOM 15 give a cap of 1500.
                Dim Monto_Tope As Double = Tope * Dias_Trabajados

                With mCONCEPTOS.Item("40")

                    ' Captured amounts skip the cap below.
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


                        'HONORARIOS/ADMINISTRATIVOS
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            'PRIMERO CALCULA SI PARAMS 40 HONORARIOS CANTIDAD FIJA ES > 0
                            If gPARAMS02.PremioPuntualidadCp > 0 Then

                                ' Cp is a multiple of the daily unit per paid day (DVIG minus
                                ' DAUS). For example, 100 × 0.2 × (15 − 1) = 280. If DAUS exceeds
                                ' DVIG the result is negative, and the cap below only lowers
                                ' values.
                                .Total = UMA_MIN_DIARIO * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then

                                ' Cc is a flat amount, not scaled by days. If neither Cp nor Cc is
                                ' positive, Total keeps its prior value.
                                .Total = gPARAMS02.PremioPuntualidadCc

                            End If

                        Else

                            'SEGUNDO CALCULA SI PARAMS 40 HONORARIOS CANTIDAD FIJA ES > 0
                            If gPARAMS02.PremioPuntualidadSp > 0 Then

                                'CALCULA CUANDO ES % FIJO
                                .Total = UMA_MIN_DIARIO * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then

                                'CALCULA CANTIDAD FIJA  / 15 * DIAS
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            End If

                        End If


                        'LIMITA EL TOTAL AL TOPE
                        If .Total >= Monto_Tope Then

                            ' An amount equal to the cap is also set to the cap, with no change in
                            ' value.
                            .Total = Monto_Tope

                        End If

                    End If


                    ' Everything is taxable. The caller decides where Gravado is accumulated.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as given. Otherwise fixed amounts are chosen by company, branch and
    ''' position prefix, and the company "001" amounts are cancelled by net absences. The result is
    ''' fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                Dim TrabajadorN As CLS_TRABAJADORc = mTRABAJADOR

                If mCONCEPTOS.Item("40B").Capturado Then

                    .Item("40B").Total = .Item("40B").Cap1

                Else
                    'CALCUL O PREMIO GERENTE
                    ' HAY QUE CALCULARLO VS INCIDENCIAS

                    Dim Ausentismo As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    ' Net absences are DAUS minus DIAST, floored at 0, so extra DIAST never
                    ' creates a negative count.
                    Ausentismo = IIf(Ausentismo < 0, 0, Ausentismo)

                    ' Position prefixes "188" (300), "187" (200) and "32" (200) apply only to
                    ' company "001". No match leaves Total at its prior value, since it is not
                    ' reset.
                    If TrabajadorN.ClaveCompania.Trim = "001" And Mid(TrabajadorN.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If TrabajadorN.ClaveCompania.Trim = "001" And Mid(TrabajadorN.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If TrabajadorN.ClaveCompania.Trim = "001" And Mid(TrabajadorN.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' This check runs after the amounts are set, so any net absence overrides them
                    ' with 0 for these three prefixes.
                    If TrabajadorN.ClaveCompania.Trim = "001" And ((Mid(TrabajadorN.ClavePuesto.Trim, 1, 3) = "188" Or (Mid(TrabajadorN.ClavePuesto.Trim, 1, 2) = "32")) Or (Mid(TrabajadorN.ClavePuesto.Trim, 1, 3) = "187")) Then
                        If Ausentismo > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    ' The branch "012" amount of company "005" is not subject to the absence
                    ' check.
                    If TrabajadorN.ClaveCompania.Trim = "005" And TrabajadorN.ClaveSucursal.Trim = "012" And Mid(TrabajadorN.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If

                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad, using concept 41 and the PremioAsistencia
    ''' parameters. For non-"C" workers the fixed Sc amount is checked before the Sp multiple, the
    ''' reverse of p_40_PremioPuntualidad, so Sc wins when both are positive. Example: Sc 300 with
    ''' DVIG 15 and DAUS 1 gives 300/15 × 14 = 280.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            'OBTENER EL IMPORTE DEL UMA O SALARIO MINIMO

            With mTRABAJADOR
                Dim Tope As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA_MIN_DIARIO As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dias_Trabajados As Double = mCONCEPTOS.Item("DNOM").Total
                Dim Monto_Tope As Double = Tope * Dias_Trabajados

                With mCONCEPTOS.Item("41")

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


                        'HONORARIOS/ADMINISTRATIVOS
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            'PRIMERO CALCULA SI PARAMS 41 HONORARIOS CANTIDAD FIJA ES > 0
                            If gPARAMS02.PremioAsistenciaCp > 0 Then

                                .Total = UMA_MIN_DIARIO * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then

                                ' Cc is a flat amount, not scaled by days. If neither Cp nor Cc is
                                ' positive, Total keeps its prior value.
                                .Total = gPARAMS02.PremioAsistenciaCc

                            End If

                        Else

                            'SEGUNDO CALCULA SI PARAMS 41 SUELDOS CANTIDAD FIJA ES > 0
                            If gPARAMS02.PremioAsistenciaSc > 0 Then

                                'CALCULA CANTIDAD FIJA  / 15 * DIAS
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then

                                'CALCULA CUANDO ES % FIJO
                                .Total = UMA_MIN_DIARIO * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            End If

                        End If

                        'LIMITA EL TOTAL AL TOPE
                        If .Total >= Monto_Tope Then

                            ' The computed amount is capped at one daily unit per DNOM day;
                            ' captured amounts never reach this cap.
                            .Total = Monto_Tope

                        End If

                    End If


                    ' Fully taxable, with no PGR1 or PGR2 addition here.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try

    End Function


#End Region


End Class
