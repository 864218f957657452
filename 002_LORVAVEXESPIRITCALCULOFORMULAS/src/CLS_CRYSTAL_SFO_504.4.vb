' Computes individual payroll earning concepts for one worker and period. Each procedure reads the
' captured inputs (Capturado, Cap1 to Cap3) of its concept from the shared concept collection and
' writes Total, Exento and Gravado back to that same concept. Most procedures also add an amount
' to the group totals "PGR1" or "PGR2" with +=, so those totals must start at zero and each
' procedure must run once per calculation, or amounts are counted twice. The year-end bonus and
' profit-sharing procedures split their amount into an exempt part, capped by a multiple of the
' daily UMA or minimum wage, and a taxable part, and record the exempt part in "EX30" or "EX31".
' Each procedure catches its own errors and shows them in a message box, so any fields written
' before the error keep their new values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_SFOPERA_FUNCTIONS

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

#Region "PROCEDIMIENTOS DE PERCEPCIONES"

    ''' <summary>
    ''' Total is set from Cap1 only when the concept is captured; otherwise it keeps whatever value
    ''' it already held. The whole Total is taxable and is added to "PGR1".
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept adds nothing to "PGR1". A captured
    ''' one adds Cap1, all of it taxable. The next four procedures follow the same pattern for their
    ''' own concepts.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ld As CLS_PERIODO
                ld = mPERIODO

                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ld As CLS_PERIODO
                ld = mPERIODO

                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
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

    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ld As CLS_PERIODO
                ld = mPERIODO

                .Item("28").Total = 0
                If .Item("28").Capturado = True Then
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
    ''' This procedure and p_29_OTRAS_PERCEPCIONES_ both write concept "29" and both add its Total
    ''' to "PGR1", so running both adds it twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ld As CLS_PERIODO
                ld = mPERIODO

                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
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

    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ld As CLS_PERIODO
                ld = mPERIODO

                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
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
    ''' Capturado is not checked here. Total takes the first non-zero value of Cap1, Cap2 or Cap3.
    ''' If all three are zero, Total keeps its previous value, which is still added to "PGR1".
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "PREMIOS E INCENTIVOS"
    ''' <summary>
    ''' Sets the year-end bonus Total from days times the daily wage (Cap1) or from a fixed amount
    ''' (Cap2). It then exempts whatever is left of the yearly 30-day exemption after what "EX30"
    ''' has already accumulated for the year in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' When captured, a non-zero Cap1 is a number of days, while Cap2 is used as an amount.
            ' When not captured, Cap1 is always read as days, so an empty Cap1 gives zero.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim mEXENTO, mEXENTOANUAL As Double
            ' Annual exemption cap: 30 days of the daily UMA when Exento_UMA is set, otherwise 30
            ' days of the minimum wage.
            mEXENTO = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            ' The values are compared as text, so an accumulated exemption that prints the same as
            ' the cap counts as fully used. Otherwise the remaining room is the cap minus the
            ' accumulated amount, and the next line makes any negative result zero.
            If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO = 0
            Else
                mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
            End If
            mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
            ' Example: with a cap of 3000 and 1000 already accumulated, 2000 remains. A Total of
            ' 5000 gives EX30 = 2000, Gravado = 3000, and adds 3000 to "PGR2". A Total at or below
            ' the remaining room is fully exempt and adds 0 to "PGR2".
            If mCONCEPTOS.Item("30").Total > mEXENTO Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A variant of the year-end bonus. Its exemption is the full 30-day cap, with no reduction for
    ''' amounts already accumulated in the year. It writes "EX30" but adds nothing to "PGR2".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lt As CLS_TRABAJADORc = mTRABAJADOR
                Dim ld As CLS_PERIODO = mPERIODO
                Dim exento_dia, exentoaguinaldoAnual As Double
                exento_dia = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                exentoaguinaldoAnual = exento_dia * 30
                Dim diasCalculo As Double
                Dim dias_aguinaldo As Integer
                Dim IsConfianza As Integer
                Dim antiguedad As Integer

                Dim dias_delmes As Integer
                ' The length of the month in which the period starts decides whether the extra day
                ' below can apply.
                dias_delmes = Date.DaysInMonth(Year(ld.FechaInicial), Month(ld.FechaInicial))

                'si es capturado entonces 
                If .Item("30").Capturado = True Then

                    ' A captured value is taken as an amount here, not as days, unlike
                    ' p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1

                    ' The comparison is strict, so a Total exactly equal to the cap goes to the
                    ' else branch; the result is the same (fully exempt, zero taxable).
                    If exentoaguinaldoAnual > .Item("30").Total Then
                        'excento

                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0

                    Else

                        .Item("30").Exento = exentoaguinaldoAnual
                        .Item("30").Gravado = .Item("30").Total - exentoaguinaldoAnual

                    End If

                    .Item("EX30").Total = .Item("30").Exento

                Else
                    'si no esta capturado entonces hay que calcularlo
                    'recuperamos la antiguedad del trabajador
                    IsConfianza = 0
                    ' One extra day is paid only when all five conditions hold: a 31-day month, a
                    ' period category starting with "Q", the month-end period, a worker type
                    ' starting with "C", and the PagoConfianza parameter switched on.
                    If dias_delmes = 31 And Mid(ld.Categoria, 1, 1) = "Q" And ld.IsMesFin = True And Mid(lt.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        IsConfianza = 1
                    End If


                    ' Seniority counts full anniversaries reached by the period end, and one
                    ' is added. For example, hired in December 2020 with the period ending in
                    ' January 2021 gives 0 + 1 = 1.
                    antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    Dim lRow As DataRow()
                    ' Looks up the bonus days for this worker type and seniority year. If no row
                    ' matches, diasCalculo stays 0 and the bonus below comes out as zero.
                    lRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & antiguedad & "'")

                    If lRow.Length > 0 Then
                        dias_aguinaldo = lRow(0)("dias_aguinaldo")
                        ' Converts yearly bonus days into a per-day accrual factor; for example,
                        ' 15 days gives 15/365 ≈ 0.041096.
                        diasCalculo = dias_aguinaldo / 365

                    End If
                    ' Cap1 is overwritten with the computed factor, so after this runs it holds a
                    ' factor rather than a captured amount.
                    .Item("30").Cap1 = diasCalculo
                    ' Example: a factor of 0.041096, DNOM 15, DPEND 0 and the extra day 1 give 16
                    ' days; with SueldoDiario 500 the Total is 0.041096 × 16 × 500 ≈ 328.77.
                    .Item("30").Total = diasCalculo * (.Item("DNOM").Total + .Item("DPEND").Total + IsConfianza) * lt.SueldoDiario
                    If exentoaguinaldoAnual > .Item("30").Total Then
                        'excento
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0

                    Else

                        .Item("30").Exento = exentoaguinaldoAnual
                        .Item("30").Gravado = .Item("30").Total - exentoaguinaldoAnual

                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total keeps its existing value. When captured, it takes the first
    ''' non-zero of Cap1, Cap2 or Cap3, or zero if all are empty.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lt As CLS_TRABAJADORc = mTRABAJADOR
            Dim ld As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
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
                Dim mEXENTO As Double
                ' Exemption cap is 15 days of the daily UMA or minimum wage. Unlike the year-end
                ' bonus, nothing is subtracted for amounts already exempted earlier in the year.
                mEXENTO = CDbl(IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                ' Example: UMA 100 gives a cap of 1500. A Total of 4000 sets EX31 = 1500, Gravado
                ' = 2500, and adds 2500 to "PGR2".
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_27B_AYUDA_GASOLINA_: an uncaptured concept keeps its prior Total, which is
    ''' added in full to "PGR1" as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The whole amount goes to "PGR2" rather than "PGR1" and is fully taxable. An uncaptured
    ''' concept keeps its prior Total.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
        End Try
    End Function

    ''' <summary>
    ''' Computes the punctuality bonus but adds it to neither "PGR1" nor "PGR2"; the whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCategoria As Integer
            Dim lc As CLS_CONCEPTO
            Dim lt As CLS_TRABAJADORc
            Dim ld As CLS_PERIODO
            Dim valorGlobal As Double
            Dim valorLocal As Double
            Dim mIS_VAR As Integer
            Dim mDias_Otras_Percepciones_CP As Double
            Dim mlimitePorc As Double
            Dim mlimite_dias_Cp As Double
            Dim dias_nomina As Double
            Dim limite_percepcion As Double
            Dim mSaldoPatron As String
            Dim mSaldoPeriodo As String
            Dim mStatus As String

            lt = mTRABAJADOR
            ' AplicaUma is compared with the literal "SI"; any other value selects the minimum
            ' wage.
            valorGlobal = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            valorLocal = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            dias_nomina = mCONCEPTOS.Item("DNOM").Total
            ' The ceiling is one daily UMA or minimum wage for each payroll day in "DNOM". It is
            ' applied only to computed amounts, not to captured ones.
            limite_percepcion = valorGlobal * dias_nomina

            With mCONCEPTOS
                lc = .Item("40")
                If lc.Capturado = True Then
                    If lc.Cap1 <> 0 Then
                        lc.Total = lc.Cap1
                    ElseIf lc.Cap2 <> 0 Then
                        lc.Total = lc.Cap2
                    ElseIf lc.Cap3 <> 0 Then
                        lc.Total = lc.Cap3
                    Else
                        lc.Total = 0
                    End If
                Else
                    ' Workers with category factor "C" use the Cp rate, a fraction of the daily
                    ' base per day worked, or else the flat Cc amount. Other workers use the Sp
                    ' rate, or else Sc spread over 15 days. Days worked means DVIG minus DAUS.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: a base of 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 ×
                            ' 13 = 130, which is under the 1500 ceiling for 15 payroll days.
                            lc.Total = valorGlobal * gPARAMS02.PremioPuntualidadCp * (.Item("DVIG").Total - .Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            lc.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            lc.Total = valorGlobal * gPARAMS02.PremioPuntualidadSp * (.Item("DVIG").Total - .Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            lc.Total = gPARAMS02.PremioPuntualidadSc / 15 * (.Item("DVIG").Total - .Item("DAUS").Total)
                        End If
                    End If
                    ' If none of the four parameters is above zero, Total keeps its previous
                    ' value, and only the ceiling is applied to it.
                    If lc.Total >= limite_percepcion Then
                        lc.Total = limite_percepcion
                    End If
                End If

                lc.Exento = 0
                lc.Gravado = lc.Total - lc.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a fixed punctuality amount from the company, branch and position keys. It is added
    ''' to "PGR1" in full as taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lt As CLS_TRABAJADORc = mTRABAJADOR

                Dim faltas As Double

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences are DAUS minus DIAST, with negative results treated as zero.
                    faltas = .Item("DAUS").Total - .Item("DIAST").Total
                    faltas = IIf(faltas < 0, 0, faltas)


                    ' The position checks compare only the first three or first two characters of
                    ' the trimmed position key. A position starting with "32" therefore matches
                    ' regardless of the characters that follow.
                    If lt.ClaveCompania.Trim = "001" And Mid(lt.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If lt.ClaveCompania.Trim = "001" And Mid(lt.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If lt.ClaveCompania.Trim = "001" And Mid(lt.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    'PREMIO DE PUNTUALIDAD Y ASISTENCIA  - POR PUESTO Y CATEGORIA

                    If lt.ClaveCompania.Trim = "001" And (Mid(lt.ClavePuesto.Trim, 1, 3) = "188" Or Mid(lt.ClavePuesto.Trim, 1, 2) = "32" Or Mid(lt.ClavePuesto.Trim, 1, 3) = "187") Then
                        ' For these company "001" positions, any absence cancels the amount. The
                        ' company "005" branch "012" amount below is not affected by absences.
                        If (faltas > 0) Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    If lt.ClaveCompania.Trim = "005" And lt.ClaveSucursal.Trim = "012" And Mid(lt.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If

                End If
                ' Workers that match none of the keys keep whatever Total the concept already
                ' held, and that value is still added to "PGR1".
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as p_40_PremioPuntualidad using the attendance parameters. For non-"C"
    ''' workers, the flat Sc amount is checked before the Sp rate, the reverse of the punctuality
    ''' order.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lc As CLS_CONCEPTO
        Dim lt As CLS_TRABAJADORc
        Dim ld As CLS_PERIODO
        Dim mCategoria As Integer
        Dim mTE As Double
        Dim mDias_Otras_Percepciones_CP As Double
        Dim mlimitePorc As Double
        Dim mlimite_dias_Cp As Double
        Dim mMonto_Otras_Percepciones As Double
        Dim dias_nomina As Double
        Dim limite_percepcion As Double
        Dim valorGlobal As Double
        Dim valorLocal As Double
        Try
            lt = mTRABAJADOR
            valorGlobal = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            valorLocal = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            dias_nomina = mCONCEPTOS.Item("DNOM").Total
            ' Ceiling is one daily UMA or minimum wage per payroll day. It limits only the
            ' computed amount.
            limite_percepcion = valorGlobal * dias_nomina
            With mCONCEPTOS
                lc = .Item("41")
                If lc.Capturado = True Then
                    If lc.Cap1 <> 0 Then
                        lc.Total = lc.Cap1
                    ElseIf lc.Cap2 <> 0 Then
                        lc.Total = lc.Cap2
                    ElseIf lc.Cap3 <> 0 Then
                        lc.Total = lc.Cap3
                    Else
                        lc.Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            lc.Total = valorGlobal * gPARAMS02.PremioAsistenciaCp * (.Item("DVIG").Total - .Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            lc.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            lc.Total = gPARAMS02.PremioAsistenciaSc / 15 * (.Item("DVIG").Total - .Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            lc.Total = valorGlobal * gPARAMS02.PremioAsistenciaSp * (.Item("DVIG").Total - .Item("DAUS").Total)
                        End If
                    End If
                    ' If no parameter applied, this clamps the previous Total. The result stays
                    ' out of "PGR1" and "PGR2" and is fully taxable.
                    If lc.Total >= limite_percepcion Then
                        lc.Total = limite_percepcion
                    End If
                End If

                lc.Exento = 0
                lc.Gravado = lc.Total - lc.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region
End Class
