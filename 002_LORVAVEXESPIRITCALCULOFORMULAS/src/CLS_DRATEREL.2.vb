' Computes one worker's earning concepts for a payroll run. Each method reads captured inputs
' (Capturado, Cap1, Cap2, Cap3) and earlier results from a concept collection keyed by code, then
' writes Total, Exento and Gravado back into the same collection. Most methods also add into
' accumulator concepts such as PGR1 and EXEN, or set per-concept exempt totals such as EX17, EX18
' and EX19. Because these accumulators are updated with +=, running a method twice for the same
' worker adds its amount twice. Some methods read amounts written by others (10C reads the Exento
' of 10, 17 and 18), so call order decides what they see.
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "Percepciones"
    ''' <summary>
    ''' Fixed overtime 10C is Cap1 times SueldoDiario divided by 7, doubled. Example: Cap1 = 4 and
    ''' SueldoDiario = 350 gives 4 * 50 * 2 = 400. Nothing is written unless 10C is Capturado. The
    ''' hours collection argument is not read.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim dSUM_GRA As Double
        Dim dSAL_MIN As Double
        Dim dST5 As Double
        Dim mPERI As CLS_PERIODO

        Try

            mPERI = mPERIODO
            mCOL_CON = mCONCEPTOS

            With mTRABAJADOR

                If mCOL_CON("10C").Capturado = True Then
                    mCOL_CON("10C").Total = mCOL_CON("10C").Cap1 * (.SueldoDiario / 7) * 2
                    ' Both parts are zeroed before the split, so a zero Total skips the block
                    ' below and leaves 10C with no exempt or taxable amount.
                    mCOL_CON("10C").Exento = 0
                    mCOL_CON("10C").Gravado = 0

                    dSAL_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERI)
                    ' dST5 is five daily minimum wages, the ceiling on the exempt half.
                    dST5 = dSAL_MIN * 5

                    If mCOL_CON("10C").Total <> 0 Then

                        ' At or below the minimum wage, the whole amount is exempt. Above it, half
                        ' is exempt up to dST5. Example: minimum 200 gives dST5 = 1000, and Total
                        ' 3000 has a half of 1500 > 1000, so Exento = 1000 and Gravado = 2000.
                        If .SueldoDiario <= dSAL_MIN Then
                            mCOL_CON("10C").Exento = mCOL_CON("10C").Total
                            mCOL_CON("10C").Gravado = 0
                        Else
                            If mCOL_CON("10C").Total / 2 <= dST5 Then
                                mCOL_CON("10C").Exento = mCOL_CON("10C").Total / 2
                                mCOL_CON("10C").Gravado = mCOL_CON("10C").Total / 2

                            Else
                                mCOL_CON("10C").Exento = dST5
                                mCOL_CON("10C").Gravado = mCOL_CON("10C").Total - dST5
                            End If

                            ' Sums the exempt amounts already stored in 10, 17 and 18. This sees
                            ' only values written before this method runs. If the sum exceeds
                            ' dST5, 10C loses its exemption and becomes fully taxable.
                            dSUM_GRA = mCOL_CON("10").Exento + mCOL_CON("17").Exento + _
                            mCOL_CON("18").Exento

                            If dSUM_GRA > dST5 Then
                                mCOL_CON("10C").Exento = 0
                                mCOL_CON("10C").Gravado = mCOL_CON("10C").Total
                            End If


                        End If
                        ' Both the minimum-wage branch and the split branch reach this point, so a
                        ' fully exempt amount is added in full to EX10 and EXEN.
                        mCOL_CON("EX10").Total += mCOL_CON("10C").Exento
                        mCOL_CON("EXEN").Total += mCOL_CON("10C").Exento

                    End If

                End If
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, and the concepts keep whatever values were set
            ' before the failure.
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, 12 takes Cap1 as its Total. When not captured, it keeps its prior Total. That
    ''' Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS

                '12.- Compensacion por salario
                If mCOL_CON("12").Capturado Then
                    mCOL_CON("12").Total = mCOL_CON("12").Cap1
                End If
                ' PGR1 accumulates even when 12 was not captured, using whatever Total the concept
                ' already held.
                mCOL_CON("PGR1").Total += mCOL_CON("12").Total
                mCOL_CON("12").Exento = 0
                mCOL_CON("12").Gravado = mCOL_CON("12").Total - mCOL_CON("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation 13 is computed only for the five listed company keys. For any other
    ''' company, Total ends at 0 and Exento and Gravado are not written. A captured nonzero Cap1 is
    ''' a manual amount. Cap3 = 1 with Cap1 = 0, or no capture at all, requests the automatic
    ''' amount. A captured Cap1 of 0 with any other Cap3 forces 0. The annual, balance and overtime
    ''' collections are not read.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim mFiltro As String
        Dim mdblDias As Double
        Dim mINT_DIAS As Integer

        'Aqui los dias ajustados en Vacaciones
        Dim mDVIG_AJ As Double
        Dim mBON As Double = 0
        Dim mAUS As Double = 0
        Dim mSAL_MIN_DF As Double
        Dim mLimiteGrav As Double
        ' mPorcBon is the 13% rate applied to the daily salary in the automatic case.
        Dim mPorcBon As Double = 0.13
        Dim pagaCompensacionEjecutiva As Boolean = False
        Dim mCOMP_EJECUTIVA As Boolean
        Dim mPERI As CLS_PERIODO
        Dim mFiltroDatosExt As String
        Dim dtRows() As DataRow

        Try
            mPERI = mPERIODO
            With mTRABAJADOR

                mCOL_CON = mCONCEPTOS
                mSAL_MIN_DF = gPARAMS02.SalarioMinimoDf
                mINT_DIAS = mPERI.Dias
                mdblDias = 0

                ' Total is reset to 0 before the company check, so workers outside the listed
                ' companies end with 13 at 0.
                mCOL_CON("13").Total = mdblDias

                If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" _
                Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" _
                Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS("13").Capturado = True Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            mdblDias = mCONCEPTOS("13").Total
                        ElseIf mCONCEPTOS("13").Cap3 = 1 Then
                            pagaCompensacionEjecutiva = True
                        Else
                            mdblDias = 0
                            mCONCEPTOS("13").Total = mdblDias
                        End If
                    Else
                        pagaCompensacionEjecutiva = True
                    End If

                    If pagaCompensacionEjecutiva Then
                        ' The automatic amount also requires the worker's row in gdtDATOsEXTRAS to
                        ' have COMP_EJECUTIVA set. A missing row or a DBNull value counts as False
                        ' and leaves mdblDias at 0.
                        dtRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        mCOMP_EJECUTIVA = False
                        If dtRows.Length > 0 Then
                            mCOMP_EJECUTIVA = CType(IIf(Not IsDBNull(dtRows(0)("COMP_EJECUTIVA")), dtRows(0)("COMP_EJECUTIVA"), False), Boolean)
                        End If


                        If mCOMP_EJECUTIVA Then

                            ' Each list is searched for ",key,", so a key matches only exactly and an
                            ' empty key never matches. An exit leaves 13 Total
                            ' at 0 and does not set Exento or Gravado.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") > 0 Then Exit Function
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") > 0 Then Exit Function


                            'Dias ajustados en vacaciones
                            mDVIG_AJ = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total

                            ' Eligible days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                            ' DIASO, floored at 0. Example: DVIG 15, DVAC 2, DAUS 1 and the others
                            ' 0 give 16 days.
                            mBON = (mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total)
                            mAUS = (mCONCEPTOS("DAUS").Total)

                            mDVIG_AJ = (mCONCEPTOS("DVIG").Total + mBON - mAUS)

                            mDVIG_AJ += mCONCEPTOS("DIASO").Total

                            If mDVIG_AJ <= 0 Then mDVIG_AJ = 0

                            ' Because * 30 and / 30 cancel, the cap is SalarioMinimoDf * 10 * 0.13
                            ' per eligible day. Example: a minimum of 250 and 16 days gives 250 *
                            ' 1.3 * 16 = 5200.
                            mLimiteGrav = mSAL_MIN_DF * 10 * 30 * 0.13 / 30 * mDVIG_AJ

                            ' The uncapped amount is 13% of SueldoDiario per eligible day.
                            ' SueldoDiario 1000 over 16 days gives 2080, which is below the 5200
                            ' cap, so 2080 is paid.
                            mdblDias = .SueldoDiario * mPorcBon * mDVIG_AJ

                            If mdblDias > mLimiteGrav Then
                                mdblDias = mLimiteGrav
                            End If

                            ' Cap2 keeps a copy of the computed amount next to Total.
                            mCOL_CON("13").Cap2 = mdblDias

                            mCOL_CON("13").Total = mdblDias

                        End If
                    End If

                    ' The whole amount is taxable. In the manual case mdblDias holds Cap1, so
                    ' Gravado equals the captured amount.
                    mCOL_CON("13").Exento = 0
                    mCOL_CON("13").Gravado = mdblDias
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Executive compensation 13A follows the same rule as 12: a captured Cap1 becomes Total, Total
    ''' goes to PGR1, and it is fully taxable.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS


        Try
            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS

                '13A.- Compensacion ejecutiva
                If mCOL_CON("13A").Capturado Then
                    mCOL_CON("13A").Total = mCOL_CON("13A").Cap1
                End If

                mCOL_CON("PGR1").Total += mCOL_CON("13A").Total
                mCOL_CON("13A").Exento = 0
                mCOL_CON("13A").Gravado = mCOL_CON("13A").Total - mCOL_CON("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Unlike 12, concept 14 tests for a nonzero Cap1 instead of Capturado. A captured zero
    ''' therefore leaves the prior Total in place, and that Total is still added to PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS

                '14.- Compensacion de renta
                If mCOL_CON("14").Cap1 <> 0 Then mCOL_CON("14").Total = mCOL_CON("14").Cap1

                mCOL_CON("PGR1").Total += mCOL_CON("14").Total
                mCOL_CON("14").Exento = 0
                mCOL_CON("14").Gravado = mCOL_CON("14").Total - mCOL_CON("14").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Double shifts pay Cap1 days at twice SueldoDiario, and Cap2 is then added as an extra
    ''' amount. Both branches give 0 for the day part when Cap1 is 0. Example: Cap1 = 2,
    ''' SueldoDiario 300 and Cap2 = 100 give 1200 + 100 = 1300, fully taxable and added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try

            mCOL_CON = mCONCEPTOS

            If mCOL_CON("15").Capturado = True Then
                If mCOL_CON("15").Cap1 <> 0 Then
                    mCOL_CON("15").Total = mCOL_CON("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCOL_CON("15").Total = 0
                End If
            Else
                mCOL_CON("15").Total = mCOL_CON("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            ' Cap2 is added after the branch, so it is paid even when Cap1 is 0.
            mCOL_CON("15").Total += mCOL_CON("15").Cap2
            mCOL_CON("PGR1").Total += mCOL_CON("15").Total
            mCOL_CON("15").Exento = 0
            mCOL_CON("15").Gravado = mCOL_CON("15").Total - mCOL_CON("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Refund 16 is Cap1 days times SueldoDiario, or the flat Cap2 when Cap1 is 0. The whole amount
    ''' is exempt and is not added to PGR1. When 16 is not captured, the existing Total is kept and
    ''' marked exempt.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR

                mCOL_CON = mCONCEPTOS

                '16.- DEVOLUCION FONACOT
                If mCOL_CON("16").Capturado = True Then
                    If mCOL_CON("16").Cap1 <> 0 Then
                        mCOL_CON("16").Total = mCOL_CON("16").Cap1 * .SueldoDiario
                    Else
                        mCOL_CON("16").Total = mCOL_CON("16").Cap2
                    End If
                End If
                mCOL_CON("16").Exento = mCOL_CON("16").Total
                mCOL_CON("16").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' 16A, 16B and 17B share one rule: a captured Cap1 becomes Total, Cap2 is added, and the sum
    ''' goes to PGR1 as fully taxable. When not captured, Cap2 is added onto whatever Total is
    ''' already stored.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS

                '16A.- Compensacion por gratificacion
                If mCOL_CON("16A").Capturado Then
                    mCOL_CON("16A").Total = mCOL_CON("16A").Cap1
                End If
                mCOL_CON("16A").Total += mCOL_CON("16A").Cap2
                mCOL_CON("PGR1").Total += mCOL_CON("16A").Total
                mCOL_CON("16A").Exento = 0
                mCOL_CON("16A").Gravado = mCOL_CON("16A").Total - mCOL_CON("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 16A, applied to concept 16B.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR

                mCOL_CON = mCONCEPTOS

                '16B.- Compensacion temporal
                If mCOL_CON("16B").Capturado Then
                    mCOL_CON("16B").Total = mCOL_CON("16B").Cap1
                End If
                mCOL_CON("16B").Total += mCOL_CON("16B").Cap2
                mCOL_CON("PGR1").Total += mCOL_CON("16B").Total
                mCOL_CON("16B").Exento = 0
                mCOL_CON("16B").Gravado = mCOL_CON("16B").Total - mCOL_CON("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 16A, applied to concept 17B.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Percepcion
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR

                mCOL_CON = mCONCEPTOS

                '17B.- Dias festivos
                If mCOL_CON("17B").Capturado Then
                    mCOL_CON("17B").Total = mCOL_CON("17B").Cap1
                End If
                mCOL_CON("17B").Total += mCOL_CON("17B").Cap2
                mCOL_CON("PGR1").Total += mCOL_CON("17B").Total
                mCOL_CON("17B").Exento = 0
                mCOL_CON("17B").Gravado = mCOL_CON("17B").Total - mCOL_CON("17B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Holidays worked pay Cap1 days at double SueldoDiario plus Cap2. Half the Total is exempt,
    ''' capped at five minimum wages when Cap1 is below 2 and at ten otherwise. Example: minimum
    ''' 200, Cap1 3, SueldoDiario 500 and Cap2 0 give Total 3000; the half, 1500, is below the 2000
    ''' cap, so Exento is 1500.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim dST5 As Double
        Dim mPERI As CLS_PERIODO

        Try

            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS
                mPERI = mPERIODO

                '17.- Festivos trabajados
                dST5 = GetSalarioMinimo_(mTRABAJADOR, mPERI)

                ' Here dST5 holds a single minimum wage; the multiples 5 and 10 are applied in the
                ' comparisons below.
                mCOL_CON("17").Total = (mCOL_CON("17").Cap1 * .SueldoDiario * 2) + mCOL_CON("17").Cap2
                mCOL_CON("PGR1").Total += mCOL_CON("17").Total
                mCOL_CON("17").Exento = 0
                If mCOL_CON("17").Cap1 < 2 Then
                    If mCOL_CON("17").Total / 2 > (dST5 * 5) Then
                        mCOL_CON("17").Exento = (dST5 * 5)
                    Else
                        mCOL_CON("17").Exento = mCOL_CON("17").Total / 2
                    End If
                Else
                    If mCOL_CON("17").Total / 2 > (dST5 * 10) Then
                        mCOL_CON("17").Exento = (dST5 * 10)
                    Else
                        mCOL_CON("17").Exento = mCOL_CON("17").Total / 2
                    End If
                End If
                ' EX17 is assigned, not accumulated, so it holds only this run's exempt amount for
                ' 17.
                mCOL_CON("EX17").Total = mCOL_CON("17").Exento
                mCOL_CON("17").Gravado = mCOL_CON("17").Total - mCOL_CON("17").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Rest days worked use the same formula and exemption caps as 17, applied to concept 18 and
    ''' mirrored into EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''Percepcion

        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim dST5 As Double
        Dim mPERI As CLS_PERIODO

        Try
            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS
                mPERI = mPERIODO

                '18.- DESCANSOS TRABAJADOS
                dST5 = GetSalarioMinimo_(mTRABAJADOR, mPERI)

                mCOL_CON("18").Total = (mCOL_CON("18").Cap1 * .SueldoDiario * 2) + mCOL_CON("18").Cap2
                mCOL_CON("PGR1").Total += mCOL_CON("18").Total
                mCOL_CON("18").Exento = 0
                If mCOL_CON("18").Cap1 < 2 Then
                    If mCOL_CON("18").Total / 2 > (dST5 * 5) Then
                        mCOL_CON("18").Exento = (dST5 * 5)
                    Else
                        mCOL_CON("18").Exento = mCOL_CON("18").Total / 2
                    End If
                Else
                    If mCOL_CON("18").Total / 2 > (dST5 * 10) Then
                        mCOL_CON("18").Exento = (dST5 * 10)
                    Else
                        mCOL_CON("18").Exento = mCOL_CON("18").Total / 2
                    End If
                End If

                ' Like EX17, EX18 is overwritten rather than added to.
                mCOL_CON("EX18").Total = mCOL_CON("18").Exento
                mCOL_CON("18").Gravado = mCOL_CON("18").Total - mCOL_CON("18").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium 19 is computed only when DVIG minus DAUS is nonzero. Cap3, Cap2 and Cap1 are
    ''' tested in that order, and only the first nonzero one drives the amount. One minimum wage per
    ''' counted day is exempt. Only the part above that limit is added to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDIAS As Double
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim dST5 As Double
        Dim mPERI As CLS_PERIODO

        Try

            With mTRABAJADOR
                mPERI = mPERIODO
                mCOL_CON = mCONCEPTOS

                mDIAS = mCOL_CON("DVIG").Total - mCOL_CON("DAUS").Total
                If mDIAS <> 0 Then

                    '19.- Prima dominical
                    If mCOL_CON("19").Cap1 <> 0 Or mCOL_CON("19").Cap2 <> 0 Or mCOL_CON("19").Cap3 <> 0 Or mCOL_CON("19").Capturado Then


                        'Si viene el dia festivo y es un dia laborable. (SOLO PARA 2 ASISTENCIAS MAX.)
                        If mCOL_CON("19").Cap3 <> 0 Then
                            ' Cap3 multiplies Cap2 * SueldoDiario directly in place of the
                            ' PrimaDominical parameter. Example: Cap2 2, SueldoDiario 400 and Cap3
                            ' 0.25 give 200. With a minimum of 250 the limit is 500, so all 200 is
                            ' exempt.
                            mCOL_CON("19").Total = mCOL_CON("19").Cap2 * .SueldoDiario * mCOL_CON("19").Cap3
                            dST5 = GetSalarioMinimo_(mTRABAJADOR, mPERI)
                            If mCOL_CON("19").Total > dST5 * mCOL_CON("19").Cap2 Then
                                mCOL_CON("EX19").Total = dST5 * mCOL_CON("19").Cap2
                                mCOL_CON("PGR1").Total = mCOL_CON("PGR1").Total + (mCOL_CON("19").Total - dST5 * mCOL_CON("19").Cap2)
                                mCOL_CON("19").Exento = dST5 * mCOL_CON("19").Cap2
                                mCOL_CON("19").Gravado = mCOL_CON("19").Total - mCOL_CON("19").Exento
                            Else
                                mCOL_CON("EX19").Total = mCOL_CON("19").Total
                                mCOL_CON("19").Exento = mCOL_CON("19").Total
                                mCOL_CON("19").Gravado = mCOL_CON("19").Total - mCOL_CON("19").Exento
                            End If

                        ElseIf mCOL_CON("19").Cap2 <> 0 Then
                            ' Cap2 days use the configured PrimaDominical rate, and this path
                            ' applies none of the exclusion checks.
                            mCOL_CON("19").Total = mCOL_CON("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical
                            dST5 = GetSalarioMinimo_(mTRABAJADOR, mPERI)
                            If mCOL_CON("19").Total > dST5 * mCOL_CON("19").Cap2 Then
                                mCOL_CON("EX19").Total = dST5 * mCOL_CON("19").Cap2
                                mCOL_CON("PGR1").Total = mCOL_CON("PGR1").Total + (mCOL_CON("19").Total - dST5 * mCOL_CON("19").Cap2)
                                mCOL_CON("19").Exento = dST5 * mCOL_CON("19").Cap2
                                mCOL_CON("19").Gravado = mCOL_CON("19").Total - mCOL_CON("19").Exento
                            Else
                                mCOL_CON("EX19").Total = mCOL_CON("19").Total
                                mCOL_CON("19").Exento = mCOL_CON("19").Total
                                mCOL_CON("19").Gravado = mCOL_CON("19").Total - mCOL_CON("19").Exento
                            End If


                        ElseIf mCOL_CON("19").Cap1 <> 0 Then

                            ' Only the Cap1 path applies the exclusion lists and the Sunday
                            ' rest-day check. Any of these exits also skips the EXEN update at the
                            ' end.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                            ' Workers whose Descanso1 or Descanso2 is DOMINGO get no premium on
                            ' this path.
                            If .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then Exit Function

                            mCOL_CON("19").Total = mCOL_CON("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical

                            dST5 = GetSalarioMinimo_(mTRABAJADOR, mPERI)
                            If mCOL_CON("19").Total > dST5 * mCOL_CON("19").Cap1 Then
                                mCOL_CON("EX19").Total = dST5 * mCOL_CON("19").Cap1
                                mCOL_CON("PGR1").Total = mCOL_CON("PGR1").Total + (mCOL_CON("19").Total - dST5 * mCOL_CON("19").Cap1)
                                mCOL_CON("19").Exento = dST5 * mCOL_CON("19").Cap1
                                mCOL_CON("19").Gravado = mCOL_CON("19").Total - mCOL_CON("19").Exento
                            Else
                                mCOL_CON("EX19").Total = mCOL_CON("19").Total
                                mCOL_CON("19").Exento = mCOL_CON("19").Total
                                mCOL_CON("19").Gravado = mCOL_CON("19").Total - mCOL_CON("19").Exento
                            End If

                        End If
                    End If
                End If

                ' Runs on every path that does not exit early, including when DVIG minus DAUS is
                ' 0, so EXEN receives whatever EX19 currently holds.
                mCOL_CON("EXEN").Total += mCOL_CON("EX19").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 pays that many days of SueldoDiario and copies the day count into DVAC.Cap1;
    ''' otherwise the flat Cap2 is paid. Without a capture, the DVAC Total is used as the day count
    ''' and is written back into 20.Cap1. The result goes to PGR1 as fully taxable.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim mAnt As Integer
        Dim mPorcentajeP As String
        Try
            With mTRABAJADOR
                mCOL_CON = mCONCEPTOS

                '20.- VACACIONES
                If mCOL_CON("20").Capturado Then
                    If (mCOL_CON("20").Cap1 <> 0) Then
                        mCOL_CON("20").Total = mCOL_CON("20").Cap1 * .SueldoDiario
                        mCOL_CON("DVAC").Cap1 = mCOL_CON("20").Cap1
                    Else
                        mCOL_CON("20").Total = mCOL_CON("20").Cap2
                    End If
                Else
                    ' With no capture and no positive DVAC days, 20 keeps its prior Total, and
                    ' that Total is still added to PGR1.
                    If mCOL_CON("DVAC").Total > 0 Then
                        mCOL_CON("20").Total = .SueldoDiario * mCOL_CON("DVAC").Total
                        mCOL_CON("20").Cap1 = mCOL_CON("DVAC").Total
                    End If
                End If

                mCOL_CON("PGR1").Total += mCOL_CON("20").Total
                mCOL_CON("20").Exento = 0
                mCOL_CON("20").Gravado = mCOL_CON("20").Total - mCOL_CON("20").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Accrues the vacation share earned during this payroll: vacation days for the worker's
    ''' seniority divided by 365, times the paid days, times SueldoDiario. The result is fully
    ''' taxable and is not added to PGR1.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
        Dim dtRow() As DataRow
        Dim mDiaActual As Integer
        Dim mPERI As CLS_PERIODO
        Dim mDiasMes As Integer
        Dim mDiasAdic As Integer
        Dim mDiasVaca As Integer
        Dim mPrimaVaca As Double
        Dim mDias As Double

        Try
            mCOL_CON = mCONCEPTOS
            With mTRABAJADOR
                mPERI = mPERIODO
                mDiasMes = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
                mDiasAdic = 0
                ' One extra day is added when all of these hold: the period starts in a 31-day
                ' month, its category begins with Q, it is flagged as month end, the worker type
                ' begins with C, and PagoConfianza is on. Month length is taken from FechaInicial.
                If mDiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin = True _
                And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    mDiasAdic = 1
                End If

                ' The count is completed anniversaries plus one. Someone hired in December whose
                ' period ends the next January counts 0 + 1 = 1.
                mDiaActual = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                'Buscar el porcentaje de vacaciones que le corresponden
                dtRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mDiaActual & "'")
                ' The lookup matches worker type and seniority year. When no row matches, all
                ' three values stay 0 and 20A ends at 0.
                mDiasVaca = 0
                mPrimaVaca = 0
                mDias = 0
                If dtRow.Length > 0 Then
                    mDiasVaca = dtRow(0)("dias_vacaciones")
                    mPrimaVaca = dtRow(0)("porcentaje_prima")
                    ' Example: 12 vacation days give 12 / 365, about 0.0329 per day.
                    mDias = (mDiasVaca / 365)
                End If

                ' Concept 21 gets the same daily ratio in Cap1 and is marked captured, so it reads
                ' as captured input from then on.
                mCOL_CON("21").Cap1 = mDias
                mCOL_CON("21").Capturado = True

                'Vacaciones que corresponden a la nomina
                mCOL_CON("20A").Cap1 = mDias
                ' Example: a ratio of 0.0329, DNOM 15, DPEND 0, one extra day and SueldoDiario 500
                ' give about 0.0329 * 16 * 500 = 263.
                mCOL_CON("20A").Total = mDias * (mCOL_CON("DNOM").Total + mCOL_CON("DPEND").Total + mDiasAdic) * mTRABAJADOR.SueldoDiario
                mCOL_CON("20A").Exento = 0
                mCOL_CON("20A").Gravado = mCOL_CON("20A").Total


            End With
        Catch ex As Exception
            ' On error, concepts 21 and 20A may already be partly written when the message is
            ' shown.
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
            Exit Function
        End Try
    End Function

#End Region

End Class
