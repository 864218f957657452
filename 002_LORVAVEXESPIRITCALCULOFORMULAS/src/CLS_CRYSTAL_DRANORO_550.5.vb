' Computes the payroll amounts for a series of perception concepts (bonuses, aids, year-end bonus,
' profit share, punctuality and attendance awards) for one worker in one period. Each function
' reads its concept's captured values (Capturado, Cap1 to Cap3) from mCONCEPTOS, or derives an
' amount from the worker, the period and the global parameters in gPARAMS02, and then splits Total
' into Exento and Gravado. Most functions also add a portion into the shared running totals "PGR1"
' or "PGR2" with +=. Those totals must therefore be reset before the series runs, and each
' function should run once per worker and period, or its amount is counted again.
Imports System.Data.SqlClient
Imports Espirit.Const

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO


    ''Funcion llamada por la formula P_33
#Region "Conceptos Promedio"


    'Calculo del concepto 27B
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Results go back only through the concept entries in mCONCEPTOS, and the function returns
        ' no value. An exception is shown in a message box and swallowed, so any fields set before
        ' the failure stay set. Every function below follows the same pattern.
        Try

            With mCONCEPTOS
                ' When the concept is not captured, Total is not reset here and keeps the value it
                ' held on entry.
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                ' The full Total goes into PGR1. Because it is added with += rather than assigned,
                ' a second call for the same worker adds the amount again.
                .Item("PGR1").Total += .Item("27B").Total

                ' Nothing is exempt, so Gravado always equals Total for this concept.
                .Item("27B").Exento = 0.0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 27D
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Starts from zero, so an uncaptured concept ends at 0 and adds 0 to PGR1.
                .Item("27D").Total = 0

                'obtengo la captura de incidencias para el trabajador correspondiente
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1

                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0.0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 27E
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0

                'obtengo la captura de incidencias para el trabajador correspondiente
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                ' The whole amount is added to PGR1 and taxed in full, the same as 27D.
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0.0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 28
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same reset-then-capture pattern: with no capture, Total, PGR1's share and
                ' Gravado are all 0.
                .Item("28").Total = 0

                'obtengo la captura de incidencias para el trabajador correspondiente
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0.0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 29 
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Writes concept "29", which p_29_OTRAS_PERCEPCIONES_ also writes and adds to
                ' PGR1. If both run in one calculation, the "29" total is counted twice in PGR1.
                .Item("29").Total = 0

                'obtengo la captura de incidencias para el trabajador correspondiente
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 29B 
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes the productivity bonus and is taxed in full.
                .Item("29B").Total = 0

                'obtengo la captura de incidencias para el trabajador correspondiente
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0.0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 29 Otras Percepciones
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. For
                ' example, Cap1 = 0 and Cap2 = 250 gives 250. If all three are zero, Total keeps
                ' its incoming value.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                ' Unlike the other concepts in this group, Total is not reset first, so whatever
                ' "29" already held is added to PGR1.
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 30 Aguinaldo
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is read as a number of days times the daily wage, so 15 ×
                ' 400 = 6000. Only when Cap1 is zero is Cap2 taken as a direct amount.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Without a capture, Total still uses Cap1 × SueldoDiario, with whatever Cap1
                    ' holds.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With

            ' Solo aplica para los aguinaldos, Excento hasta 30 Dias de Salario Minimno Df
            Dim mTopeExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Subtracts the exemption already used this year ("EX30" annual accumulation). When
            ' the accumulation equals the ceiling, compared as text, the remaining exemption is
            ' set straight to 0.
            If CStr(mTopeExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mTopeExento = 0
            Else
                mTopeExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' If earlier payments used more than the ceiling, the difference would be negative, so
            ' it is clamped to 0.
            mTopeExento = IIf(mTopeExento <= 0, 0, mTopeExento)

            With mCONCEPTOS
                ' With 2000 of exemption left and Total 2500: EX30 = 2000, PGR2 gains 500, Exento
                ' = 2000 and Gravado = 500.
                If .Item("30").Total > mTopeExento Then
                    .Item("EX30").Total = mTopeExento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mTopeExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When Total fits under the remaining exemption, all of it is exempt and PGR2
                    ' gains 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 30 Aguinaldo
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' TOTAL is a local Double that starts at 0. If no table row matches below, the computed
        ' year-end bonus is 0.
        Dim _
            mCOLL_CON As CLS_COLLECTION_CONCEPTOS, _
            mTRA As CLS_TRABAJADORc, _
            mPER As CLS_PERIODO, _
            mROWS As DataRow(), _
            mDIAS_AGUINALDO As Integer, _
            TOTAL As Double
        Try
            mCOLL_CON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            ' Ceiling of 30 daily units of UMA or minimum wage, chosen by Exento_UMA. Unlike
            ' p_30_AGUINALDO_, it does not subtract the exemption already used in the year.
            Dim mDiasMaximoExento As Double = IIf(mCOLL_CON.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mMontoMaximoExento As Double = mDiasMaximoExento * 30
            ' The number of days in the month where the period starts; only a 31-day month can
            ' earn the extra day below.
            Dim mDiasMesActual As Integer = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            ' A captured Cap1 is taken as the amount itself, not as days.
            If mCOLL_CON.Item("30").Capturado Then
                mCOLL_CON.Item("30").Total = mCOLL_CON.Item("30").Cap1
                ' With a ceiling of 3000 and Total 4000, Exento = 3000 and Gravado = 1000. A Total
                ' equal to the ceiling takes the else branch and gives the same split.
                If mMontoMaximoExento > mCOLL_CON.Item("30").Total Then
                    mCOLL_CON.Item("30").Exento = mCOLL_CON.Item("30").Total
                    mCOLL_CON.Item("30").Gravado = 0
                Else
                    mCOLL_CON.Item("30").Exento = mMontoMaximoExento
                    mCOLL_CON.Item("30").Gravado = mCOLL_CON.Item("30").Total - mMontoMaximoExento
                End If
                ' EX30 mirrors the exempt part so later steps can read it from the collection.
                mCOLL_CON.Item("EX30").Total = mCOLL_CON.Item("30").Exento
            Else
                Dim mDiasQuincena As Integer = 0
                ' Adds one day only when all of these hold: the month has 31 days, the period
                ' category starts with "Q", the period closes the month, the worker type starts
                ' with "C", and PagoConfianza is on.
                If (mDiasMesActual = 31 And Mid(mPER.Categoria, 1, 1) = "Q") And mPER.IsMesFin And (Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then mDiasQuincena = 1
                ' Completed years up to the period end, plus one. A hire in December with a period
                ' ending the next January gives 0 + 1 = 1. The +1 makes the first year 1.
                Dim mAntiguedadAnio As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Looks up the integration table by worker type and seniority year. Single quotes
                ' in the type are doubled so the key stays inside the filter's string literal.
                mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedadAnio & "'")
                If mROWS.Length > 0 Then
                    ' Only the first matching row is used.
                    mDIAS_AGUINALDO = mROWS(0).Item("dias_aguinaldo")
                    ' Converts yearly bonus days into a per-day factor, so 15 days gives 15 / 365
                    ' ≈ 0.041096.
                    TOTAL = mDIAS_AGUINALDO / 365
                End If
                ' Cap1 is overwritten with the factor, so anything reading Cap1 afterwards sees
                ' the factor, not a captured value.
                mCOLL_CON.Item("30").Cap1 = TOTAL
                ' Factor × (regular days + pending days + extra day) × daily wage. For example,
                ' 0.041096 × (15 + 0 + 1) × 500 ≈ 328.77.
                mCOLL_CON.Item("30").Total = TOTAL * (mCOLL_CON.Item("DNOM").Total + mCOLL_CON.Item("DPEND").Total + mDiasQuincena) * mTRA.SueldoDiario

                ' Same ceiling split as the captured branch. This path does not add to PGR2,
                ' unlike p_30_AGUINALDO_.
                If mMontoMaximoExento > mCOLL_CON.Item("30").Total Then
                    mCOLL_CON.Item("30").Exento = mCOLL_CON.Item("30").Total
                    mCOLL_CON.Item("30").Gravado = 0
                Else
                    mCOLL_CON.Item("30").Exento = mMontoMaximoExento
                    mCOLL_CON.Item("30").Gravado = mCOLL_CON.Item("30").Total - mMontoMaximoExento
                End If
                mCOLL_CON.Item("EX30").Total = mCOLL_CON.Item("30").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 31
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
                        ' When not captured, Total keeps its incoming value.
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

                        ' The ceiling here is 15 daily units and is applied to this payment alone,
                        ' with no annual accumulation.
                        Dim mTopeExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' With a daily value of 100 the ceiling is 1500. A Total of 2000 gives
                        ' EX31 = 1500, PGR2 gains 500, Exento = 1500 and Gravado = 500.
                        If .Item("31").Total > mTopeExento Then
                            .Item("EX31").Total = mTopeExento
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = mTopeExento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 31A 
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total comes from Cap1 only when captured and is otherwise left as it was. The
                ' full amount goes into PGR1.
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 32B
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 and Cap2 are considered here; Cap3 is ignored.
                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                ' Unlike the other PGR2 contributors, the whole amount goes in, because nothing is
                ' exempt.
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0.0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    'Calculo de Premio de Puntualidad
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim mSalMin, mSalMinA As Double, _
                mSALARIO, mTOTAL_CRITERIO As Double

                ' The reference daily value is UMA when AplicaUma is the text "SI", and the
                ' minimum wage otherwise. This flag is separate from Exento_UMA.
                mSalMin = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSalMinA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSALARIO = mCONCEPTOS.Item("DNOM").Total
                ' The award's upper limit is the reference daily value times the regular days. For
                ' example, 100 × 15 = 1500.
                mTOTAL_CRITERIO = mSalMin * mSALARIO

                mCONCEPTO = mCONCEPTOS.Item("40")

                'obtengo la captura de incidencias para el trabajador correspondiente
                If mCONCEPTO.Capturado Then
                    ' Captured amounts are used as given; the upper limit below applies only to
                    ' computed amounts.
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' Workers whose factor category is "C" use the Cp/Cc parameters; all others
                    ' use Sp/Sc. If the relevant pair of parameters are both zero, Total keeps its
                    ' incoming value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' A rate times the reference value times the days effectively worked.
                            ' With Cp = 0.1, value 100, DVIG 15 and DAUS 2: 0.1 × 100 × 13 = 130.
                            mCONCEPTO.Total = mSalMin * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            mCONCEPTO.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            mCONCEPTO.Total = mSalMin * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' A 15-day amount prorated to the days worked. With Sc = 300 and 13
                            ' days: 300 / 15 × 13 = 260.
                            mCONCEPTO.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Caps the computed award at the upper limit. A Total equal to the limit is
                    ' simply reassigned the same value.
                    If mCONCEPTO.Total >= mTOTAL_CRITERIO Then
                        mCONCEPTO.Total = mTOTAL_CRITERIO
                    End If
                End If

                ' The award is taxed in full. It is not added to PGR1 or PGR2 in this function.
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    'Calculo del concepto 40B
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim mAUS_INJUST As Double
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Unjustified absences are total absences minus justified days, clamped to
                        ' 0 below, so justified days cannot turn into a credit.
                        mAUS_INJUST = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total

                        If mAUS_INJUST < 0 Then
                            mAUS_INJUST = 0
                        End If

                        ' In company "001" the amount depends on the first three characters of the
                        ' position key: 188 gives 300 and 187 gives 200. A position starting with
                        ' "32" also gives 200. Other workers keep Total's incoming value.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' In company "001" those same positions lose the whole award if there is
                        ' even one unjustified absence. For example, DAUS 3 and DIAST 2 leaves 1,
                        ' which sets 0.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If mAUS_INJUST > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        ' Company "005", branch "012", position 188 always gets 100; unjustified
                        ' absences are not checked for this case.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If


                    ' Both the captured and the computed amounts go fully into PGR1 and are taxed
                    ' in full.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0.0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function


    'Calculo de Premio de Asistencia
    ''Existe  Asistencia y puntualidad (Reconoce su buen desempeño en la asistencia)
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim mSalMin, mSalMinA As Double, _
                mSALARIO, mTOTAL_CRITERIO As Double

                ' Same reference value and upper limit as the punctuality award, read from concept
                ' "41"'s AplicaUma flag.
                mSalMin = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSalMinA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSALARIO = mCONCEPTOS.Item("DNOM").Total
                mTOTAL_CRITERIO = mSalMin * mSALARIO

                mCONCEPTO = mCONCEPTOS.Item("41")

                'obtengo la captura de incidencias para el trabajador correspondiente
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            mCONCEPTO.Total = mSalMin * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            mCONCEPTO.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For non-"C" workers, the fixed Sc amount is checked before the Sp rate.
                        ' This is the reverse of p_40_PremioPuntualidad, so when both are set, Sc
                        ' wins here.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            mCONCEPTO.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            mCONCEPTO.Total = mSalMin * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' The cap applies only to computed amounts. With a reference value of 100 and
                    ' DNOM 15, no computed award exceeds 1500.
                    If mCONCEPTO.Total >= mTOTAL_CRITERIO Then
                        mCONCEPTO.Total = mTOTAL_CRITERIO
                    End If
                End If

                ' Fully taxed. As with concept 40, nothing is added to PGR1 or PGR2 here.
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
