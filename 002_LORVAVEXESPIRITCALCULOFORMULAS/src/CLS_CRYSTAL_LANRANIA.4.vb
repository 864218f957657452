' Calculates the amount of each payroll concept for one worker and one period inside a shared
' concept collection keyed by concept code. Each routine sets the concept's Total and ends by
' splitting it into Exento and Gravado, where Gravado is Total minus Exento. Several routines also
' add their result into the running accumulators "PGR1" or "PGR2", so each should run once per
' calculation. The routines for aguinaldo (30) and PTU (31) cap the exempt part at a multiple of a
' minimum wage taken from the global parameters in gPARAMS02 or MOD_FUNCIONES. Day-count concepts
' such as DNOM, DPEND, DVIG, DAUS and DIAST are read, not computed here, so they must already hold
' their totals. Any exception is caught inside the routine and shown in a message box, and the
' values written before the failure stay in place.
Imports LORVAVEX.PROCNASA.MATH
Imports LORVAVEX.PROCNASA.SQL

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured concept: Cap1 becomes the Total, the whole amount is taxable, and it is added to
    ''' PGR1. A concept that is not captured ends with a Total of zero.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pPE As CLS_PERIODO = mPERIODO
                ' Clearing Total first keeps a value left from an earlier pass from being added to
                ' PGR1 again when the concept is not captured.
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                ' PGR1 is a running sum shared by several routines here, so this adds to it rather
                ' than replacing it.
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_27E_UTILES_ESCOLARES_ for concept "28": reset, take Cap1 when
    ''' captured, add to PGR1, all taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pPE As CLS_PERIODO = mPERIODO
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
    ''' Follows the same pattern for concept "29". p_29_OTRAS_PERCEPCIONES_ also writes concept "29"
    ''' and adds it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pPE As CLS_PERIODO = mPERIODO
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

    ''' <summary>
    ''' Follows the same pattern for concept "29B", with no exempt part.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pPE As CLS_PERIODO = mPERIODO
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
    ''' Takes the first non-zero value among Cap1, Cap2 and Cap3. Unlike p_29_BONO_, this routine
    ''' does not check Capturado and does not reset Total. When all three are zero, Total keeps
    ''' whatever it held before, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OTRAS_PERCEPCIONES_PARTICULARES
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("29").Cap1 <> 0 Then
                    mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap1
                ElseIf mCONCEPTOS.Item("29").Cap2 <> 0 Then
                    mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap2
                ElseIf mCONCEPTOS.Item("29").Cap3 <> 0 Then
                    mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap3
                End If

                .Item("PGR1").Total += mCONCEPTOS.Item("29").Total

                mCONCEPTOS.Item("29").Exento = 0
                mCONCEPTOS.Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured with Cap1: Cap1 is treated as a number of days and multiplied by the daily salary.
    ''' Captured with only Cap2: Cap2 is used as a direct amount. Not captured: Cap1 times the daily
    ''' salary is used anyway. The exempt part is limited by what remains of 30 times the zone
    ''' minimum wage after the exempt aguinaldo already accumulated this year in mANUALES "EX30".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("30").Capturado Then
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

            Dim mACUMULAR As Double = (gPARAMS02.SalarioMinimoZona * 30)
            ' Remaining exempt room for the year. Example: a minimum wage of 200 gives 6000; with
            ' 4500 already accumulated, 1500 remains. Equality is tested on the string forms of
            ' the two Doubles. When they match, the room becomes 0.
            If CStr(mACUMULAR) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mACUMULAR = 0
            Else
                mACUMULAR = mACUMULAR - mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A remaining room of zero or less becomes 0.01, so a fully used limit still exempts
            ' one cent. Example: with 6000 accumulated and a Total of 2000, Exento is 0.01 and
            ' Gravado is 1999.99.
            mACUMULAR = IIf(mACUMULAR <= 0, 0.01, mACUMULAR)

            ' Example: with 1500 of room and a Total of 2000, EX30 is 1500, and Gravado and the
            ' amount added to PGR2 are both 500. In the Else branch everything is exempt and PGR2
            ' receives 0.
            If mCONCEPTOS.Item("30").Total > mACUMULAR Then
                mCONCEPTOS.Item("EX30").Total = mACUMULAR
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mACUMULAR
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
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
    ''' Aguinaldo paid through payroll. The exempt cap is a flat 30 times the zone minimum wage, and
    ''' the annual amount in mANUALES is not consulted. A captured Cap1 is used as the amount.
    ''' Otherwise the amount is prorated from the aguinaldo days in the integration table. Nothing
    ''' is added to PGR1 or PGR2 here.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim pPE As CLS_PERIODO = mPERIODO
                Dim mSALARIO_MIN As Double = gPARAMS02.SalarioMinimoZona
                Dim mMONTO_AGUI As Double = (mSALARIO_MIN * 30)
                ' The number of days in the month of the period start is used only for the 31-day
                ' test below.
                Dim mTOT_DIAS_MESES As Integer = DateTime.DaysInMonth(Year(pPE.FechaInicial), Month(pPE.FechaInicial))
                Dim mDIAS_ADIC_DOMINGO As Integer
                Dim mANTIGUEDAD As Integer
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    If mMONTO_AGUI > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMONTO_AGUI
                        .Item("30").Gravado = .Item("30").Total - mMONTO_AGUI
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    mDIAS_ADIC_DOMINGO = 0
                    ' One extra day is paid only when all of these hold: the month has 31 days,
                    ' the period category starts with "Q", the period closes the month, the worker
                    ' type starts with "C", and PagoConfianza is on. And, not AndAlso, evaluates
                    ' every operand.
                    If mTOT_DIAS_MESES = 31 And Mid(pPE.Categoria, 1, 1) = "Q" And pPE.IsMesFin = True And Mid(pTR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mDIAS_ADIC_DOMINGO = 1
                    End If
                    ' Seniority is the completed years at the period end, plus one. Someone hired
                    ' in December and paid in January of the next year counts as 1.
                    mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The lookup is by worker type and seniority in dbTIPOSINTEGRACION, with the
                    ' filter built by string concatenation. If no row matches, mDIAS_AGUI and
                    ' mIGUAL stay 0 and the Total becomes 0.
                    Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    Dim mDIAS_AGUI As Integer
                    Dim mIGUAL As Double
                    If mROWS.Length > 0 Then
                        ' Only the first matching row is used.
                        mDIAS_AGUI = mROWS(0).Item("dias_aguinaldo")
                        ' The / operator gives a Double, so the daily fraction is kept. For
                        ' example, 15 days gives about 0.041096.
                        mIGUAL = mDIAS_AGUI / 365

                    End If
                    ' Cap1 is overwritten with the daily factor, so anything reading Cap1 later
                    ' sees the factor and not a captured amount.
                    .Item("30").Cap1 = mIGUAL
                    ' Example: a factor of 0.041096, DNOM 15, DPEND 0, one extra day and a daily
                    ' salary of 500 gives 16 × 0.041096 × 500 ≈ 328.77.
                    .Item("30").Total = mIGUAL * (.Item("DNOM").Total + .Item("DPEND").Total + mDIAS_ADIC_DOMINGO) * mTRABAJADOR.SueldoDiario
                    If mMONTO_AGUI > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMONTO_AGUI
                        .Item("30").Gravado = .Item("30").Total - mMONTO_AGUI
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment. When the concept is captured, the first non-zero of Cap1, Cap2 or
    ''' Cap3 sets the Total, and if all are zero it becomes 0. When it is not captured, the existing
    ''' Total is kept. The exempt part is capped at 15 times the minimum wage that applies to this
    ''' worker and period.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pPE As CLS_PERIODO = mPERIODO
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

                ' Example: a minimum wage of 200 gives a limit of 3000. A PTU of 5000 then gives
                ' EX31 3000, Gravado 2000, and 2000 added to PGR2.
                Dim mLIMITE_EXEN As Double = MOD_FUNCIONES.GetSalarioMinimo_(pTR, pPE) * 15

                If .Item("31").Total > mLIMITE_EXEN Then
                    .Item("EX31").Total = mLIMITE_EXEN
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mLIMITE_EXEN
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
        End Try
    End Function

    ''' <summary>
    ''' Total is not reset here. When the concept is not captured, its existing Total is still added
    ''' to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured: Cap1, or Cap2 when Cap1 is zero. Not captured: the existing Total is kept. The
    ''' amount goes to PGR2, not PGR1, and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Punctuality bonus. A captured value takes the first non-zero cap. Otherwise the value
    ''' depends on CategoriaFactor: "C" uses the per-day factor Cp or the fixed amount Cc, and any
    ''' other category uses Sp or Sc. When both parameters of a pair are zero, Total is left
    ''' unchanged. Only the calculated value is capped, at the DF minimum wage times DNOM. Nothing
    ''' is added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSALARIO_MINIMO_DF As Double = gPARAMS02.SalarioMinimoDf
            Dim mSALARIO_MINIMO_ZONA As Double = gPARAMS02.SalarioMinimoZona
            Dim mTOTAL_DIAS As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mTOPE As Double = mSALARIO_MINIMO_DF * mTOTAL_DIAS
            With mCONCEPTOS.Item("40")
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
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: a DF minimum wage of 250, Cp 0.1, DVIG 15 and DAUS 2 give
                            ' 250 × 0.1 × 13 = 325.
                            .Total = mSALARIO_MINIMO_DF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) 'ESTA EN VEZ DE DIAS TRABAJADOS
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mSALARIO_MINIMO_DF * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total) 'ESTA EN VEZ DE DIAS TRABAJADOS
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is divided by 15 and multiplied by the days present. For example,
                            ' Sc 300 with 13 days gives 260.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Example: 250 × DNOM 15 = 3750 is the cap, so 325 is kept as is.
                    If .Total >= mTOPE Then
                        .Total = mTOPE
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
    ''' Uncaptured amounts are fixed values chosen by company, branch and position-code prefix. The
    ''' checks run in sequence, so a later match overrides an earlier one. If no rule matches, Total
    ''' keeps its prior value. The result is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mRESTA As Double
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences beyond DIAST, floored at zero. Example: DAUS 2 and DIAST 1 give 1.
                    mRESTA = .Item("DAUS").Total - .Item("DIAST").Total
                    mRESTA = IIf(mRESTA < 0, 0, mRESTA)
                    If pTR.ClaveCompania.Trim = "001" And Mid(pTR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If pTR.ClaveCompania.Trim = "001" And Mid(pTR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If pTR.ClaveCompania.Trim = "001" And Mid(pTR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If
                    ' For company "001" positions starting "188", "187" or "32", any remaining
                    ' absence cancels the amount set above. Example: position 1885 with mRESTA 1
                    ' goes from 300 to 0.
                    If pTR.ClaveCompania.Trim = "001" And (Mid(pTR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(pTR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(pTR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If mRESTA > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If
                    ' This rule comes after the absence check, so this company, branch and
                    ' position combination gets 100 whatever its absences.
                    If pTR.ClaveCompania.Trim = "005" And pTR.ClaveSucursal.Trim = "012" And Mid(pTR.ClavePuesto.Trim, 1, 3) = "188" Then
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
    ''' Same scheme as p_40_PremioPuntualidad with the attendance parameters. In the category other
    ''' than "C", the fixed Sc amount is checked before the per-day Sp factor, which is the reverse
    ''' of the punctuality routine.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSALARIO_MINIMO_DF As Double = gPARAMS02.SalarioMinimoDf
            Dim mSALARIO_MINIMO_ZONA As Double = gPARAMS02.SalarioMinimoZona
            Dim mTOTAL_DIAS As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mTOPE As Double = mSALARIO_MINIMO_DF * mTOTAL_DIAS
            With mCONCEPTOS.Item("41")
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
                            .Total = mSALARIO_MINIMO_DF * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mSALARIO_MINIMO_DF * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    If .Total >= mTOPE Then
                        .Total = mTOPE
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
    ''' Captured: Cap2 is preferred over Cap1. Concept "53E" is overwritten, not added to, with the
    ''' same Total, and then PGR1 is increased.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim pPE As CLS_PERIODO = mPERIODO
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Not captured: only company "005", branch "005" receives a value. That value is concept
    ''' "40B"'s Cap1, its captured input, and not its Total. Other workers keep the prior Total,
    ''' which is still added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If pTR.ClaveCompania.Trim = "005" And pTR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

End Class
