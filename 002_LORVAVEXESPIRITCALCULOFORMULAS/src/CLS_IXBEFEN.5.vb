' Calculates individual payroll concepts for one worker and one period. Each method reads and
' writes entries of a shared concepts collection keyed by concept code. For most concepts, a
' manually captured entry takes its Total from the first nonzero of Cap1, Cap2 and Cap3. Otherwise
' the Total is derived from the worker's daily salary, minimum-wage parameters, day-count concepts
' or saved balances. Total is then split into Exento and Gravado, and several methods add amounts
' with += into the accumulator concepts PGR1, PGR2, PGR3, EXEN and EX44, so each method must run
' once per calculation, after the concepts it reads. Exceptions are shown in a message box, and
' concepts already changed before the failure keep their new values.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_COMUN

Partial Public Class CLS_IXBEFEN : Implements I_FORMULARIO
    ''' <summary>
    ''' Sets concept 30 and splits it against an annual exempt cap. When captured, Cap1 counts days
    ''' at the daily salary and Cap2 is a direct amount. When not captured, Cap1 is always treated
    ''' as days. The taxable excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Holds the remaining exempt amount: first the annual cap, then the cap minus what EX30
        ' has already accumulated this year.
        Dim wF1 As Double
        Try
            'DIAS BAJA
            With mCONCEPTOS
                ' Cap1 takes precedence over Cap2; if both are zero the Total becomes 0.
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


                wF1 = gPARAMS02.SalarioMinimoZona * 30         'UMA
                ' Equality is tested on the string forms of both Doubles, so values that print the
                ' same give exactly 0 rather than a tiny floating-point remainder.
                If CStr(wF1) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    wF1 = 0.0
                Else
                    wF1 -= mANUALES("EX30").AcumuladoAnual
                End If
                ' The remaining exempt cap never drops below 0, so once the annual cap is used
                ' up, each later payment is fully taxable. Example: SalarioMinimoZona 100
                ' gives a cap of 3000; with 1200 already in EX30, the remaining cap is 1800; a
                ' Total of 2500 becomes 1800 exempt and 700 taxable.
                wF1 = IIf(wF1 <= 0, 0, wF1)
                ' Only the part of Total above the remaining cap is taxable; EX30 records the
                ' exempt part for this period.
                If .Item("30").Total > wF1 Then
                    .Item("EX30").Total = wF1
                    ' PGR2 is accumulated with +=, so running this method twice in one calculation
                    ' counts the taxable part twice.
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = wF1
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the cap the whole Total is exempt, so the amount added to PGR2 here
                    ' is 0.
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
    ''' Sets concept 31 and splits it against an exempt cap of 15 times the minimum wage from
    ''' GetSalarioMinimo_. When not captured, the Total already in the concept is kept. Example: a
    ''' minimum of 100 gives a cap of 1500, so a Total of 2000 leaves 1500 in EX31 and 500 taxable,
    ''' which is added to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wF1 As Double
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                mCONCEPTOS = mCONCEPTOS
                ' Only a captured concept is recalculated here, taking the first nonzero of Cap1,
                ' Cap2, Cap3.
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

                wF1 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("31").Total > wF1 Then  'ESPECIFICADO UMA 
                    .Item("EX31").Total = wF1
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = wF1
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
    ''' Sets concept 31A as a fully taxable amount and adds all of it to PGR2. When captured, Cap3
    ''' is a direct amount; otherwise the Total is Cap1 times Cap2, for example 10 times 50 gives
    ''' 500.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same concept code 31A as p_31A_COMPENSACION_PTU_, but takes only Cap1 and adds
    ''' the Total to PGR1 instead of PGR2. The whole Total is taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32B from Cap1 or else Cap2 when captured, and keeps the existing Total
    ''' otherwise. The whole amount is taxable and is added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado = True Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 39, which is always fully taxable and is not added to any PGR accumulator.
    ''' </summary>
    Public Function p_39_COMPENSACION_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wSUMA As Double
        Dim wSDMINDF As Double
        Try
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            wSDMINDF = gPARAMS02.SalarioMinimoDf
            'COMPENSACION ALIMENTICIA
            With mCONCEPTOS
                ' Total is cleared first, so a concept that is not captured and fails the
                ' eligibility test below ends at 0.
                .Item("39").Total = 0
                If .Item("39").Capturado = True Then
                    .Item("39").Total = .Item("39").Cap1
                Else
                    ' The automatic amount applies only when the category factor starts with "C"
                    ' and the daily salary is at least 2.4 times SalarioMinimoDf.
                    If Mid$(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" And mTRABAJADOR.SueldoDiario >= wSDMINDF * 2.4 Then
                        ' Payable days are the days in force minus absences and rest days, floored
                        ' at 0. Example: with SalarioMinimoDf of 100, DVIG 15, DAUS 2 and DDESC 2,
                        ' there are 11 days, so the Total is 100 times 0.2 times 11, which is 220.
                        wSUMA = .Item("DVIG").Total - (.Item("DAUS").Total + .Item("DDESC").Total)
                        wSUMA = IIf(wSUMA < 0, 0, wSUMA)
                        .Item("39").Total = wSDMINDF * 0.2 * wSUMA
                        ' Concept 59A receives a copy only in this automatic branch; a captured 39
                        ' leaves 59A untouched.
                        .Item("59A").Total = .Item("39").Total
                    End If
                End If
                .Item("39").Exento = 0
                .Item("39").Gravado = .Item("39").Total - .Item("39").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_39_COMPENSACION_ALIMENTOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 40 as fully taxable. When not captured, Cap1 is used only for branch "003" with
    ''' position "005"; every other worker keeps the existing Total. The amount is not added to any
    ''' accumulator.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim wSDMINDF As Double
        Dim wSUMA As Double
        Try
            wSDMINDF = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("40")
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
                    ' Both keys are trimmed before comparison, so padded values still match.
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 40A from Cap1 when captured and adds the Total, whether captured or
    ''' pre-existing, to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40A").Capturado = True Then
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
    ''' Applies the same rules as p_40_PremioPuntualidad to concept 41: the first nonzero capture,
    ''' or Cap1 for branch "003" and position "005".
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim wSDMINDF As Double
        Dim wSUMA As Double
        Try
            wSDMINDF = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("41")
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
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings-fund contribution, concept 42. It is capped at a limit derived from the
    ''' minimum wage and is treated as fully exempt. MOD_CALCULO "F" together with an IsFiniquito of
    ''' 0 zeroes the concept. The final value is added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                     ByVal MOD_CALCULO As String)
        Dim wSum1 As Double = 0.0
        Dim wSum2 As Double = 0.0
        Dim wNumDias As Integer
        Dim wValor As Double
        Dim wSMAZ As Double
        Dim wMax As Double
        Dim wFACTOR As Double
        Dim wPORCENTAJE As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        wSMAZ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is the minimum times 30.4166 times 10 times 0.13, then halved.
                        ' Example: a minimum of 100 gives 3954.158, and halving that gives
                        ' 1977.079.
                        wMax = wSMAZ * 30.4166 * 10 * 0.13
                        wMax = wMax / 2
                        wNumDias = mPERIODO.Dias
                        ' A captured concept uses only Cap1; Cap2 and Cap3 are ignored here.
                        If mCONCEPTOS("42").Capturado = True Then
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                wValor = mCONCEPTOS("42").Total
                            Else
                                wValor = 0
                                mCONCEPTOS("42").Total = wValor
                            End If
                            ' In mode "F", a concept not marked for finiquito is zeroed across
                            ' Total and all captures, and its captured flag is cleared, so it
                            ' contributes 0.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                wValor = 0
                                mCONCEPTOS("42").Cap1 = wValor
                                mCONCEPTOS("42").Cap2 = wValor
                                mCONCEPTOS("42").Cap3 = wValor
                                mCONCEPTOS("42").Total = wValor
                                mCONCEPTOS("42").Capturado = 0
                            End If
                            ' These Exento and Gravado values are overwritten after the branch,
                            ' once the cap has been applied.
                            .Item("42").Exento = wValor
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                        Else
                            'CALCULO


                            wFACTOR = .Item("DVIG").Total + .Item("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total

                            ' Days added to the nominal days: vacation, DIASC, pending, rest and
                            ' SEPD days. Absences in DAUS are subtracted next.
                            wSum1 = .Item("DVAC").Total + .Item("DIASC").Total + _
                                                .Item("DPEND").Total + _
                                                .Item("DDESC").Total + mCONCEPTOS("SEPD").Total
                            wSum2 = .Item("DAUS").Total
                            ' Example: DNOM 15, DPEND 1, DAUS 2 and all other day concepts at 0
                            ' give a factor of 14. A negative result is floored to 0.
                            wFACTOR = .Item("DNOM").Total + wSum1 - wSum2
                            If wFACTOR <= 0 Then
                                wFACTOR = 0
                            End If



                            ' Workers whose type starts with "S" use FondoAhorroSp; all others use
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                wPORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                wPORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If

                            ' The base is the daily salary times the day factor plus the Total of
                            ' concept 14, times the percentage. Example: 300 times 14 is 4200, and
                            ' with concept 14 at 0 and a percentage of 0.05 the value is 210.
                            wValor = (mTRABAJADOR.SueldoDiario * (wFACTOR) + mCONCEPTOS("14").Total) * (wPORCENTAJE)
                            ' Cap1 keeps the day factor used, so the computed days stay visible on
                            ' the concept.
                            .Item("42").Cap1 = wFACTOR
                            .Item("42").Total = wValor
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                wValor = 0
                                mCONCEPTOS("42").Cap1 = wValor
                                mCONCEPTOS("42").Cap2 = wValor
                                mCONCEPTOS("42").Cap3 = wValor
                                mCONCEPTOS("42").Total = wValor
                                mCONCEPTOS("42").Capturado = 0
                            End If
                        End If

                        ' The cap applies to both captured and computed values.
                        If wValor > wMax Then
                            wValor = wMax
                        End If
                        .Item("42").Total = wValor
                        ' The whole capped value is exempt. EXEN is accumulated with +=, so this
                        ' method must run only once per calculation.
                        .Item("EX42").Total = wValor ' INC EXENTOS
                        'INC EXENTOS
                        .Item("EXEN").Total += .Item("EX42").Total
                        .Item("42").Exento = wValor
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 42A from the first nonzero capture and keeps the existing Total when not
    ''' captured. Exento and Gravado are both forced to 0 whatever the Total is.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 43 from the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If
    ''' all three are zero, the existing Total stays. The Total is fully taxable and is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 44, the worker's fund refund. When not captured, the Total comes from saved
    ''' balance "54" if it exists; otherwise it is unchanged. The whole Total is exempt.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' EX44 is assigned here, not added to, so this must run before
                ' p_44A_DevolucionFondoAhorroEmpresa, which adds the employer part with +=.
                mCONCEPTOS("EX44").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 44A from the first nonzero capture or, when not captured, from saved balance
    ''' "54A" if present. The whole Total is exempt and is added to EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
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
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 43, the same code that p_43_ValesGasolina_ uses. When not captured, the Total
    ''' is the annual accumulation of 54 minus half of the Total of 71, because division binds
    ''' before subtraction. Example: 5000 minus 1000 divided by 2 gives 4500. Exento and Gravado are
    ''' not changed.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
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
                    'Por whatsapp del 17 Junio 2021
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 43A with the same formula as p_43_LiquidacionFondoAhorroTrabajador, reading
    ''' concepts 54 and 71. Exento and Gravado are not changed.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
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
                    'Por whatsapp del 17 Junio 2021
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines the fund refunds into concept 44Z. When not captured, the Total is the sum of 44,
    ''' 44A and 28; for example, 1000 plus 1000 plus 200 gives 2200. It must run after the methods
    ''' that set those three concepts.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured 44Z with all three captures at zero keeps its existing Total.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source concepts are zeroed even when 44Z was captured, so their amounts
                ' appear only in 44Z. A second call would find them already at 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' Exento and Gravado are both set to 0 regardless of the combined Total.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
