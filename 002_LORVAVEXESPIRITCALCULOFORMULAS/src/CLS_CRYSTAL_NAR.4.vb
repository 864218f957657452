' Computes pay concepts for one worker and period. Each method takes the captured inputs
' (Capturado, Cap1 to Cap3) or worker, period and gPARAMS02 values, sets that concept's Total, and
' then splits it into Exento and Gravado. All concepts share one CLS_COLLECTION_CONCEPTOS keyed by
' code. Methods read counters such as DNOM, DVIG, DAUS and DPEND, so those must already hold the
' period's values, and several add their amounts into the PGR1 or PGR2 accumulators with +=. Every
' method catches any exception, shows it in a MessageBox and does not rethrow, so fields written
' before the failure stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ADODB_

Partial Public Class CLS_CRYSTAL_NAR
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPE As CLS_PERIODO = mPERIODO

            'Totalizar
            mCO("29B").Total = 0

            ' Total was reset to 0 just above, so an uncaptured 29B adds nothing to PGR1 instead
            ' of carrying over a value left from earlier.
            If mCO("29B").Capturado Then
                mCO("29B").Total = mCO("29B").Cap1
            End If

            'Acumular el total a la percepciones gravables      PGR1
            mCO("PGR1").Total += mCO("29B").Total
            'Asignar Exentos y Gravados. 
            mCO("29B").Exento = 0
            ' With Exento forced to 0, the whole Total is gravado. Because PGR1 is accumulated
            ' with +=, running this twice in one calculation counts the amount twice.
            mCO("29B").Gravado = mCO("29B").Total - mCO("29B").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Takes the first nonzero of Cap1, Cap2 and Cap3, with no Capturado check. If all
            ' three are 0, Total is not reset and keeps whatever value it already had, and that
            ' value is still added to PGR1.
            If mCO("29").Cap1 <> 0 Then
                mCO("29").Total = mCO("29").Cap1
            ElseIf mCO("29").Cap2 <> 0 Then
                mCO("29").Total = mCO("29").Cap2
            ElseIf mCO("29").Cap3 <> 0 Then
                mCO("29").Total = mCO("29").Cap3
            End If
            mCO("PGR1").Total += mCO("29").Total
            'Asignar Exentos y Gravados. 
            mCO("29").Exento = 0
            mCO("29").Gravado = mCO("29").Total - mCO("29").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' A captured 30 uses Cap1 as a count of days times SueldoDiario, or else Cap2 as a
            ' fixed amount. When 30 is not captured, Cap1 times SueldoDiario is still used, so a
            ' Cap1 of 0 gives a Total of 0.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            'Determinar el Importe GRAVADO Y EXENTO del concepto
            'deteminar el limite del EXENTO
            Dim mLimiteExento As Double = gPARAMS02.SalarioMinimoZona * 30
            ' The yearly exempt limit is SalarioMinimoZona times 30, minus what EX30 has already
            ' accumulated this year. The two values are compared by their string forms, so the
            ' remaining limit becomes exactly 0 only when their text matches.
            If CStr(mLimiteExento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mLimiteExento = 0
            Else
                mLimiteExento = mLimiteExento - mANUALES("EX30").AcumuladoAnual
            End If
            ' A non-positive remaining limit becomes 0.01, so once the yearly limit is used up
            ' almost all of Total is gravado. Example: SalarioMinimoZona 100 gives a limit of
            ' 3000; with 1000 accumulated, 2000 remains; a Total of 2500 then gives EX30 2000,
            ' PGR2 += 500 and Gravado 500.
            mLimiteExento = IIf(mLimiteExento <= 0, 0.01, mLimiteExento)
            If mCONCEPTOS("30").Total > mLimiteExento Then
                mCONCEPTOS("EX30").Total = mLimiteExento
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mLimiteExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' In this branch EX30 equals Total, so the amount added to PGR2 is 0.
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            'este liit de exento 
            Dim mSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
            Dim mLimiteEXENTO As Double = mSalarioMinimoZona * 30
            ' DaysInMonth uses the month of FechaInicial. Only a 31-day month can qualify for the
            ' extra day in mDiasMatrix.
            Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPE.FechaInicial), Month(mPE.FechaInicial))
            ' The captured path uses Cap1 as a ready amount capped by a flat SalarioMinimoZona
            ' times 30. Unlike p_30_AGUINALDO_, this method does not subtract the yearly EX30
            ' accumulation and adds nothing to PGR2.
            If mCO("30").Capturado Then
                mCO("30").Total = mCO("30").Cap1
                ' When Total equals the limit exactly, the else branch runs and gives Exento equal
                ' to the limit and Gravado 0.
                If mLimiteEXENTO > mCO("30").Total Then
                    mCO("30").Exento = mCO("30").Total
                    mCO("30").Gravado = 0
                Else
                    mCO("30").Exento = mLimiteEXENTO
                    mCO("30").Gravado = mCO("30").Total - mLimiteEXENTO
                End If
                mCO("EX30").Total = mCO("30").Exento
            Else
                Dim mDiasMatrix As Integer = 0
                Dim mMesesTrabajados As Integer = 0
                Dim mFACTOR As Double
                Dim mDiasFondos As Integer = 0
                ' One extra day is added only when all five conditions hold. VB's And does not
                ' short-circuit, so every operand is evaluated; a Nothing TipoTrabajador throws
                ' here and ends in the catch.
                If mDiasMes = 31 And Mid(mPE.Categoria, 1, 1) = "Q" And mPE.IsMesFin And Mid(mTR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    mDiasMatrix = 1
                End If
                'calcular los meses trabajados
                mMesesTrabajados = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                'calcular los meses trabajados


                'determinar la tabla deinfluencia
                Dim dr As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & mMesesTrabajados & "'")
                ' If no row matches, mFACTOR stays at its default of 0, so Cap1 and Total both
                ' come out as 0.
                If dr.Length > 0 Then
                    mDiasFondos = dr(0).Item("dias_aguinaldo")
                    mFACTOR = mDiasFondos / 365
                End If
                'determinar la tabla deinfluencia
                'asignar factor
                mCO("30").Cap1 = mFACTOR
                ' Days are DNOM plus DPEND plus the extra day. Example: dias_aguinaldo 15 gives a
                ' factor of 15/365; with DNOM 15, DPEND 0 and one extra day that is 16 days; at a
                ' SueldoDiario of 365, Total = 15/365 × 16 × 365 = 240.
                mCO("30").Total = mFACTOR * (mCO("DNOM").Total + mCO("DPEND").Total + mDiasMatrix) * mTRABAJADOR.SueldoDiario
                '-------------
                If mLimiteEXENTO > mCO("30").Total Then
                    mCO("30").Exento = mCO("30").Total
                    mCO("30").Gravado = 0
                Else
                    mCO("30").Exento = mLimiteEXENTO
                    mCO("30").Gravado = mCO("30").Total - mLimiteEXENTO
                End If
                mCO("EX30").Total = mCO("30").Exento
            End If
        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Takes the first nonzero of Cap1 to Cap3, or 0 if all are zero. When 31 is not
            ' captured, Total is left as it was and is still split below.
            If (mCO("31").Capturado) Then
                If mCO("31").Cap1 <> 0 Then
                    mCO("31").Total = mCO("31").Cap1
                ElseIf mCO("31").Cap2 <> 0 Then
                    mCO("31").Total = mCO("31").Cap2
                ElseIf mCO("31").Cap3 <> 0 Then
                    mCO("31").Total = mCO("31").Cap3
                Else
                    mCO("31").Total = 0
                End If
            End If
            ' The exempt cap is 15 times the value returned by GetSalarioMinimo_ for this worker
            ' and period. Example: 100 gives a cap of 1500; a Total of 2000 then gives EX31 1500,
            ' PGR2 += 500 and Gravado 500.
            Dim mTOPEEXENTO As Double = GetSalarioMinimo_(mTR, mPE) * 15
            If mCO("31").Total > mTOPEEXENTO Then
                mCO("EX31").Total = mTOPEEXENTO
                mCO("PGR2").Total += (mCO("31").Total - mCO("EX31").Total)
                mCO("31").Exento = mTOPEEXENTO
                mCO("31").Gravado = mCO("31").Total - mCO("31").Exento
            Else
                mCO("EX31").Total = mCO("31").Total
                mCO("PGR2").Total += (mCO("31").Total - mCO("EX31").Total)
                mCO("31").Exento = mCO("31").Total
                mCO("31").Gravado = mCO("31").Total - mCO("31").Exento
            End If

        Catch ex As System.Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only a captured 31A sets Total. Otherwise the existing Total is kept and added to
            ' PGR1 in full.
            If mCO("31A").Capturado Then
                mCO("31A").Total = mCO("31A").Cap1
            End If
            mCO("PGR1").Total += mCO("31A").Total
            mCO("31A").Exento = 0
            mCO("31A").Gravado = mCO("31A").Total - mCO("31A").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured 32B uses Cap1, or else Cap2, or else 0. Cap3 is ignored here.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If

            ' The whole Total goes to PGR2 and nothing is exempt.
            mCO("PGR2").Total += mCO("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim mSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
            Dim mDiasPeriodo As Double = mCONCEPTOS("DNOM").Total
            ' The cap is SalarioMinimoDf times the DNOM days and is applied only to the calculated
            ' path below; captured amounts are never capped.
            Dim ForceTOPE As Double = mSalarioMinimoDf * mDiasPeriodo
            With mCONCEPTOS("40")
                If .Capturado Then
                    'si esta capturado 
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
                    ' Workers whose CategoriaFactor is "C" use the Cp or Cc parameters, and all
                    ' others use Sp or Sc. Within each pair the first positive parameter wins. If
                    ' none is positive, Total keeps its previous value, and that value is still
                    ' capped.
                    If mTR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Worked days are DVIG minus DAUS. Example: SalarioMinimoDf 100,
                            ' PremioPuntualidadCp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 =
                            ' 130, below a cap of 1500 when DNOM is 15.
                            .Total = mSalarioMinimoDf * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If

                    ElseIf gPARAMS02.PremioPuntualidadSp > 0 Then
                        .Total = mSalarioMinimoDf * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                        ' Sc is divided by 15 to give a daily amount, then multiplied by the
                        ' worked days, so 15 worked days yield the full Sc.
                        .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    End If
                    If .Total >= ForceTOPE Then
                        .Total = ForceTOPE
                    End If
                End If
                ' No accumulator is updated for 40; only Exento and Gravado are set.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            If mCO("40B").Capturado Then
                mCO("40B").Total = mCO("40B").Cap1
            Else
                ' somProa is DAUS minus DIAST, floored at 0. It is used only by the rule that
                ' zeroes the 40B amount.
                Dim somProa As Double = mCO("DAUS").Total - mCO("DIAST").Total
                somProa = IIf(somProa < 0, 0, somProa)
                ' These rules run in order and later ones overwrite earlier ones. A ClavePuesto
                ' matching none of them leaves Total at its previous value.
                If mTR.ClaveCompania.Trim() = "001" And Mid(mTR.ClavePuesto.Trim(), 1, 3) = "188" Then
                    mCO("40B").Total = 300
                End If
                If mTR.ClaveCompania.Trim() = "001" And Mid(mTR.ClavePuesto.Trim(), 1, 3) = "187" Then
                    mCO("40B").Total = 200
                End If
                If mTR.ClaveCompania.Trim() = "001" And Mid(mTR.ClavePuesto.Trim(), 1, 2) = "32" Then
                    mCO("40B").Total = 200
                End If
                'validacion premio puntualidad
                If mTR.ClaveCompania.Trim() = "001" And (Mid(mTR.ClavePuesto.Trim(), 1, 3) = "188" Or Mid(mTR.ClavePuesto.Trim(), 1, 2) = "32" Or Mid(mTR.ClavePuesto.Trim(), 1, 3) = "187") Then
                    If somProa > 0 Then mCO("40B").Total = 0
                End If
                ' This rule runs after the zeroing step, so its 100 is kept whatever somProa is.
                If mTR.ClaveCompania.Trim() = "005" And mTR.ClaveSucursal.Trim() = "012" And Mid(mTR.ClavePuesto.Trim(), 1, 3) = "188" Then
                    mCO("40B").Total = 100
                End If
                ''validacion premio puntualidad             
            End If
            ' The final 40B Total, whether captured or calculated, goes to PGR1 in full.
            mCO("PGR1").Total += mCO("40B").Total
            mCO("40B").Exento = 0
            mCO("40B").Gravado = mCO("40B").Total - mCO("40B").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim mSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
            Dim mDiasPeriodo As Double = mCONCEPTOS("DNOM").Total
            Dim ForceTOPE As Double = mSalarioMinimoDf * mDiasPeriodo

            With mCONCEPTOS("41")
                If .Capturado Then
                    'si esta capturado 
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
                    ' Mirrors p_40_PremioPuntualidad with the Asistencia parameters. For non-"C"
                    ' workers, Sc is checked before Sp here, while p_40_PremioPuntualidad checks
                    ' Sp first.
                    If mTR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mSalarioMinimoDf * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    ElseIf gPARAMS02.PremioAsistenciaSc > 0 Then
                        .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                        .Total = mSalarioMinimoDf * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    End If
                    ' A calculated amount is capped at SalarioMinimoDf times the DNOM days; a
                    ' captured amount is not.
                    If .Total >= ForceTOPE Then
                        .Total = ForceTOPE
                    End If
                End If
                ' As with 40, the result is split into Exento and Gravado but added to no
                ' accumulator.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            ' A captured 41A prefers Cap2 and falls back to Cap1. An uncaptured 41A keeps its
            ' previous Total as the base.
            If mCO("41A").Capturado Then
                If mCO("41A").Cap2 <> 0 Then
                    mCO("41A").Total = mCO("41A").Cap2
                Else
                    mCO("41A").Total = mCO("41A").Cap1
                End If
            End If
            'Calcular total 
            If mTR.ClaveCompania.Trim() = "012" And mPE.IsMesFin Then
                ' The three code lists do not overlap, so at most one increment applies. A
                ' ClavePuesto shorter than five characters matches none of them.
                If Mid(mTR.ClavePuesto.Trim(), 5, 3) = "605" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "615" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "623" Then
                    mCO("41A").Total += 100
                End If
                If Mid(mTR.ClavePuesto.Trim(), 5, 3) = "610" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "628" Then
                    mCO("41A").Total += 150
                End If
                If Mid(mTR.ClavePuesto.Trim(), 5, 3) = "612" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "613" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "616" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "601" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "607" Or Mid(mTR.ClavePuesto.Trim(), 5, 3) = "608" Then
                    mCO("41A").Total += 80
                End If
            End If

            ' 53E is overwritten with 41A's Total, not accumulated. Example: a captured Cap2 of 50
            ' plus the 150 increment sets both 41A and 53E to 200.
            mCO("53E").Total = mCO("41A").Total
            mCO("PGR1").Total += mCO("41A").Total
            mCO("41A").Exento = 0
            mCO("41A").Gravado = mCO("41A").Total - mCO("41A").Exento


        Catch ex As System.Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            If mCO("41B").Capturado Then

                mCO("41B").Total = mCO("41B").Cap1
            Else
                ' An uncaptured 41B is set only for company "005", branch "005". It copies 40B's
                ' Cap1 rather than 40B's Total; for anyone else, Total keeps its previous value.
                If mTR.ClaveCompania.Trim() = "005" And mTR.ClaveSucursal.Trim() = "005" Then
                    mCO("41B").Total = mCO("40B").Cap1
                End If
            End If
            ' The whole Total goes to PGR1 with += and nothing is exempt, so a second call in the
            ' same calculation adds the amount again.
            mCO("PGR1").Total += mCO("41B").Total
            mCO("41B").Exento = 0
            mCO("41B").Gravado = mCO("41B").Total - mCO("41B").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

End Class
