' Calculates payroll concept amounts for one worker and period by writing Total, Exento and
' Gravado on entries of a concepts collection keyed by code. Each method either takes a captured
' value (Capturado with Cap1, Cap2, Cap3) or derives the amount from global parameters in
' gPARAMS02, day counts such as DNOM, DVIG and DAUS, and for concept 30 the dbTIPOSINTEGRACION
' table. It then splits the amount into exempt and taxable parts, and several methods add to the
' shared accumulators PGR1 or PGR2. Those accumulators are incremented, never assigned, so each
' method must run once per calculation, and the day-count entries must already hold their totals.
' Exceptions are shown in a message box and swallowed, so entries written before the failure keep
' their new values.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.FORMULARIO 'agregado para DEFINICION 
Imports LORVAVEX.ESPIRIT.FORMULARIO.CLASES 'agregado para DEFINICION

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is reset to zero and set to Cap1 only when the concept is captured, so an uncaptured
    ''' 27E contributes nothing to PGR1. Exento is forced to zero, so Gravado always equals Total.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                Dim mCON As CLS_PERIODO = mPERIODO
                ' Resetting first keeps a Total left over from an earlier calculation from being
                ' added to PGR1 again.
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            ' Any exception ends the method here, after some entries may already be changed; the
            ' function returns no value either way.
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_27E pattern for concept 28: captured Cap1 or zero, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                Dim mCON As CLS_PERIODO = mPERIODO
                .Item("28").Total = 0
                If .Item("28").Capturado = True Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_27E pattern for concept 29. p_29_OTRAS_PERCEPCIONES_ writes the same entry and
    ''' also adds it to PGR1.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                Dim mCON As CLS_PERIODO = mPERIODO
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then .Item("29").Total = .Item("29").Cap1
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_27E pattern for concept 29B: captured Cap1 or zero, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                Dim mCON As CLS_PERIODO = mPERIODO
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2, Cap3. For example, Cap1 0,
    ''' Cap2 150, Cap3 80 gives 150. When all three are zero, Total keeps whatever value the entry
    ''' already had.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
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
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Total is days times daily wage when Cap1 is set; a captured Cap2 is used as a direct amount
    ''' only when Cap1 is zero. Uncaptured entries always use Cap1 times SueldoDiario. The exempt
    ''' limit is 30 times SalarioMinimoZona, less the EX30 amount already accumulated for the year.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'primero inicializa smz y luego calcula limite exento 
                Dim mSMZ As Double = gPARAMS02.SalarioMinimoZona * 30
                ' Compares the text forms of the two numbers. Exact equality means the yearly
                ' exempt allowance is used up, so the limit becomes zero.
                If CStr(mSMZ) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mSMZ = 0
                Else
                    mSMZ = mSMZ - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' A limit of zero or less becomes 0.01, so even an exhausted allowance leaves one
                ' cent exempt. For example, with Total 500, Exento is 0.01 and Gravado is 499.99.
                mSMZ = IIf(mSMZ <= 0, 0.01, mSMZ)

                ' Example: SalarioMinimoZona 100 gives 3000; with 1000 already accumulated the
                ' limit is 2000. A Total of 2500 gives EX30 2000, Gravado 500, and adds 500 to
                ' PGR2.
                If .Item("30").Total > mSMZ Then
                    .Item("EX30").Total = mSMZ
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = mSMZ
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' At or under the limit the whole amount is exempt, so PGR2 receives zero from
                    ' this branch.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, the exempt limit here is a flat 30 times SalarioMinimoZona with no
    ''' deduction for amounts already exempted this year, and nothing is added to PGR2. EX30 is set
    ''' to the exempt part in both branches.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                Dim mEMPLEADO As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCON As CLS_PERIODO = mPERIODO

                Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
                Dim mSalarioMinimoZona As Double = mSalarioMinimo * 30

                Dim mDiasNocturnos As Integer
                ' Day count of the month in which the period starts; used only to decide the extra
                ' day below.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mCON.FechaInicial), Month(mCON.FechaInicial))

                ' A captured Cap1 is taken as the amount itself, not as a number of days.
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' When the limit equals Total, the Else branch runs; it also gives Exento
                    ' equal to Total and Gravado zero.
                    If mSalarioMinimoZona > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mSalarioMinimoZona
                        .Item("30").Gravado = .Item("30").Total - mSalarioMinimoZona
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                Else

                    mDiasNocturnos = 0
                    ' One extra day is added only when every condition holds: a 31-day month, a
                    ' category starting with Q, IsMesFin, a worker type starting with C, and the
                    ' PagoConfianza flag.
                    If mDiasMes = 31 And Mid(mCON.Categoria, 1, 1) = "Q" And mCON.IsMesFin = True And Mid(mEMPLEADO.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mDiasNocturnos = 1
                    End If

                    ' Completed years at the period end, plus 1. Joining in December with a period
                    ' ending the next January gives 0 completed years, so the seniority used is 1.
                    Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim mDiasAguinaldoFact As Double
                    Dim mDiasAguinaldo As Integer
                    ' Looks up days by worker type and seniority; single quotes in the type are
                    ' doubled so the filter expression stays valid. With no matching row, the
                    ' factor stays zero, so Total and Exento become zero.
                    Dim myDataRow() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND " & "antiguedad = '" & mANTIGUEDAD & "'")
                    If myDataRow.Length > 0 Then
                        mDiasAguinaldo = myDataRow(0).Item("dias_aguinaldo")
                        ' The division gives a fraction of a year. For example, 15 days gives
                        ' 15/365, about 0.0411.
                        mDiasAguinaldoFact = mDiasAguinaldo / 365
                    End If

                    ' Cap1 is overwritten with the factor, so any later reader of Cap1 sees the
                    ' factor, not a captured value.
                    .Item("30").Cap1 = mDiasAguinaldoFact
                    ' Example: factor 15/365, DNOM 15, DPEND 0, one extra day and SueldoDiario 365
                    ' give 15/365 × 16 × 365 = 240.
                    .Item("30").Total = mDiasAguinaldoFact * (.Item("DNOM").Total + .Item("DPEND").Total + mDiasNocturnos) * mEMPLEADO.SueldoDiario

                    If mSalarioMinimoZona > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mSalarioMinimoZona
                        .Item("30").Gravado = .Item("30").Total - mSalarioMinimoZona
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Captured entries take the first non-zero Cap; uncaptured entries keep their existing Total.
    ''' The exempt limit is 15 times the result of GetSalarioMinimo_ for this worker and period.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                Dim mEMPLEADO As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCON As CLS_PERIODO = mPERIODO

                If .Item("31").Capturado = True Then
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

                Dim mSalarioMinimoZona As Double = GetSalarioMinimo_(mEMPLEADO, mCON) * 15

                ' Example: a minimum of 100 gives a limit of 1500. A Total of 2000 gives EX31
                ' 1500, Gravado 500, and adds 500 to PGR2; a Total of 1200 is fully exempt and
                ' adds zero.
                If .Item("31").Total > mSalarioMinimoZona Then
                    .Item("EX31").Total = mSalarioMinimoZona
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mSalarioMinimoZona
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                'SI TIENE UNA CANTIDAD YA FIJA, SALEN EN ESTATUS 190 DIFERENCIAS
                If .Item("31A").Capturado = True Then .Item("31A").Total = .Item("31A").Cap1
                ' When not captured, Total is not reset, so whatever value the entry already held
                ' is added to PGR1.
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Captured entries use Cap1, then Cap2, else zero; uncaptured entries keep their existing
    ''' Total. The amount goes in full to PGR2, not PGR1, and is fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Obteniendo datos
            '---------------------------------------------
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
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
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Writes only concept 40 and touches neither PGR1 nor PGR2. Captured amounts are used as
    ''' given; calculated amounts are capped at SalarioMinimoDf times the DNOM days.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("40") 'Aqui solo existe una linea para TALBEVIO
                Dim mEMPLEADO As CLS_TRABAJADORc = mTRABAJADOR
                Dim mSM As Double = gPARAMS02.SalarioMinimoDf
                Dim mSMZ As Double = gPARAMS02.SalarioMinimoZona
                Dim mDiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mLimExS As Double = mSM * mDiasNomina

                If .Capturado = True Then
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
                    ' Category C uses a per-day rate on SalarioMinimoDf when PremioPuntualidadCp
                    ' is positive, otherwise a fixed PremioPuntualidadCc. Other categories use Sp
                    ' the same way, otherwise Sc spread over 15 days. If no parameter is positive,
                    ' Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: SM 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 =
                            ' 130.
                            .Total = mSM * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If

                    Else 'SINDICALIZADOS
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mSM * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' With DNOM 15 and SM 100, the cap is 1500, so the 130 above is unchanged.
                    ' Captured amounts never reach this cap.
                    If .Total >= mLimExS Then
                        .Total = mLimExS
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Captured entries use Cap1. Otherwise the amount comes from fixed rules on company, position
    ''' prefix and absences, and the result is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                Dim mTRABAJADORX As CLS_TRABAJADORc = mTRABAJADOR
                Dim mFALTAS As Double

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1

                Else

                    ' Absences are DAUS less DIAST, floored at zero, so a larger DIAST cannot
                    ' produce a negative count.
                    mFALTAS = .Item("DAUS").Total - .Item("DIAST").Total
                    mFALTAS = IIf(mFALTAS < 0, 0, mFALTAS)

                    'Aplicacion de Reglas para CONCEPTO 40B (PREMIO DE ASISTENCIA_A):

                    If mTRABAJADORX.ClaveCompania.Trim = "001" And Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 3) = "188" Then _
                    .Item("40B").Total = 300
                    ' The rules are separate Ifs, so a later match overwrites an earlier one. If
                    ' none matches, Total keeps its prior value.
                    If mTRABAJADORX.ClaveCompania.Trim = "001" And Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 3) = "187" Then _
                        .Item("40B").Total = 200
                    If mTRABAJADORX.ClaveCompania.Trim = "001" And Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 2) = "32" Then _
                        .Item("40B").Total = 200

                    ' For the company 001 positions above, any absence removes the amount set by
                    ' the earlier rules.
                    If mTRABAJADORX.ClaveCompania.Trim = "001" And (Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 3) = "187") Then _
                        If mFALTAS > 0 Then .Item("40B").Total = 0


                    'agregado 11-04-11
                    'Vivienda
                    If mTRABAJADORX.ClaveCompania.Trim = "005" And mTRABAJADORX.ClaveSucursal.Trim = "012" And Mid(mTRABAJADORX.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 100

                End If

                ' Runs for both captured and calculated amounts, adding the final Total to PGR1.
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Follows the same structure and cap as p_40_PremioPuntualidad, using the PremioAsistencia
    ''' parameters. In the non-C branch, Sc is checked before Sp, which is the reverse of p_40's
    ''' order.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("41")
                Dim mEMPLEADO As CLS_TRABAJADORc = mTRABAJADOR
                Dim mSM As Double = gPARAMS02.SalarioMinimoDf
                Dim mSMZ As Double = gPARAMS02.SalarioMinimoZona
                Dim mDiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mLimExS As Double = mSM * mDiasNomina

                If .Capturado = True Then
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mSM * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else 'SINDICALIZADOS
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' Example: Sc 300, DVIG 15 and DAUS 0 give 300/15 × 15 = 300; one
                            ' absence gives 280.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mSM * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' The cap is SalarioMinimoDf times DNOM, applied only to calculated amounts;
                    ' Total equal to the cap stays the same.
                    If .Total >= mLimExS Then
                        .Total = mLimExS
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        Finally
        End Try
    End Function

End Class
