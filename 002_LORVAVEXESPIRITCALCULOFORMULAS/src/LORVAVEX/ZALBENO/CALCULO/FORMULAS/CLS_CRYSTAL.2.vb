' Payroll concept formulas for one worker: each method reads the captured inputs (Capturado, Cap1,
' Cap2, Cap3) of a concept entry in the keyed concept collection and writes its Total, Exento and
' Gravado. Several methods also add into shared aggregate entries: PGR1 (taxable income), EXEN
' (total exempt), and EX10, EX17, EX18 and EX19. That makes the order of calls matter. p_10C reads
' the exempt amounts of concepts 10, 17 and 18, so it must run after them. The day-count entries
' (DVIG, DAUS, DVAC, DPEND, DNOM and others) must already hold their totals before p_13, p_19,
' p_20 and p_20A run. Every method catches its own exceptions and shows the message in a
' MessageBox instead of rethrowing, so a failed concept leaves whatever values it had already
' written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS.clsFONACOT
Imports LORVAVEX.ZALBENO.MOD_PROCESOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Doubled extra hours: the daily wage divided by 7 gives an hourly rate, which is multiplied
    ''' by the hours in Cap1 and doubled. For example, Cap1 = 3 and SueldoDiario = 700 give 3 × 100
    ''' × 2 = 600. When 10C is not captured, its Total, Exento and Gravado keep whatever they held
    ''' before.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mEXENTOS, mGRAVADO, mSM1 As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            ' Aqui se calcula el concepto de HORAS EXTRAS DOBLES
            ' POR TRABAJADOR
            '---------------
            If mCONCEPTOS_("10C").Capturado Then
                mCONCEPTOS_("10C").Total = (mCONCEPTOS_("10C").Cap1 * (mTRABAJADOR_.SueldoDiario / 7)) * 2
                mCONCEPTOS_("10C").Exento = 0
                mCONCEPTOS_("10C").Gravado = 0
                ' The exemption ceiling is five minimum wages, taken from GetSalarioMinimo_ for
                ' this worker and period.
                mSM1 = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                mEXENTOS = (mSM1) * 5
                If mCONCEPTOS_("10C").Total <> 0 Then
                    ' A worker earning the minimum wage or less gets the whole amount exempt.
                    ' Above that, half is exempt up to the ceiling: with SM = 200 (ceiling 1000),
                    ' Total 600 gives 300 exempt and 300 taxed, and Total 3000 gives 1000 exempt
                    ' and 2000 taxed.
                    If mTRABAJADOR_.SueldoDiario <= mSM1 Then
                        mCONCEPTOS_("10C").Exento = mCONCEPTOS_("10C").Total
                        mCONCEPTOS_("10C").Gravado = 0
                    Else
                        If mCONCEPTOS_("10C").Total / 2 <= mEXENTOS Then
                            mCONCEPTOS_("10C").Exento = mCONCEPTOS_("10C").Total / 2
                            mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total / 2
                        Else
                            mCONCEPTOS_("10C").Exento = mEXENTOS
                            mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total - mEXENTOS
                        End If
                        ' mEXENTOS is reused here for the combined exemptions already booked on
                        ' concepts 10, 17 and 18. If they already pass five minimum wages, all of
                        ' 10C becomes taxable. This only has effect if those concepts ran first.
                        mEXENTOS = mCONCEPTOS_("10").Exento + mCONCEPTOS_("17").Exento + mCONCEPTOS_("18").Exento
                        If mEXENTOS > (mSM1 * 5) Then mCONCEPTOS_("10C").Exento = 0 : mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total
                    End If
                    ' These are += accumulations, so calling the method twice in one run adds the
                    ' 10C exemption twice. They only run when Total is non-zero.
                    mCONCEPTOS_("EX10").Total += mCONCEPTOS_("10C").Exento
                    mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Compensation taken straight from Cap1 when captured. Otherwise the existing Total is kept.
    ''' Either way the full amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            ' Aqui se calcula el concepto de COMPENSACION SALARIO
            ' POR TRABAJADOR
            '---------------
            If mCONCEPTOS_("12").Capturado Then mCONCEPTOS_("12").Total = mCONCEPTOS_("12").Cap1
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("12").Total
            mCONCEPTOS_("12").Exento = 0
            mCONCEPTOS_("12").Gravado = mCONCEPTOS_("12").Total - mCONCEPTOS_("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Executive compensation, computed only for company keys 001 to 005. For any other company,
    ''' Total is reset to 0 and Exento and Gravado are left untouched. mSM comes from the global
    ''' minimum-wage parameter, not from GetSalarioMinimo_.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mDIAS_PERIODO, mTOTAL, mSALDO_DIAS As Double
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mSM As Double
        Dim mDIAS As Integer
        Dim mPERIODO_ As CLS_PERIODO, mPJE, mPERIODO_DT, dblDiasCom As Double
        Dim mCapturado As Boolean = False
        Dim mCOM_ESPECIAL As Boolean
        Try
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mSM = gPARAMS02.SalarioMinimoDf
            mDIAS = mPERIODO_.Dias
            mTOTAL = 0
            ' Resetting Total first means every early exit below leaves the concept at zero rather
            ' than at a stale value.
            mCONCEPTOS_("13").Total = mTOTAL
            If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "002" Or mTRABAJADOR_.ClaveCompania.Trim = "003" Or mTRABAJADOR_.ClaveCompania.Trim = "004" Or mTRABAJADOR_.ClaveCompania.Trim = "005" Then
                ' A captured non-zero Cap1 is used as the amount directly. A captured zero Cap1
                ' with Cap3 = 1 asks for the formula. Any other captured case gives zero. An
                ' uncaptured concept always goes to the formula.
                If mCONCEPTOS("13").Capturado Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        mTOTAL = mCONCEPTOS("13").Total
                    ElseIf mCONCEPTOS("13").Cap3 = 1 Then

                        mCapturado = True
                    Else
                        mTOTAL = 0
                        mCONCEPTOS("13").Total = mTOTAL

                    End If
                Else
                    mCapturado = True
                End If
                ' POR TRABAJADOR
                '---------------
                If mCapturado Then
                    Dim drTRABAJADOR() As DataRow
                    'Busco al trabajador en la tabla de datos extras 
                    drTRABAJADOR = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim & "'")
                    mCOM_ESPECIAL = False
                    '--------------------------------------------------------------------------------------
                    'Cheque  m campo de compensacion ejeutiva 
                    '----------------------------------------
                    If drTRABAJADOR.Length > 0 Then
                        ' With Option Strict Off, the Object returned by IIf is converted
                        ' implicitly to Boolean.
                        mCOM_ESPECIAL = IIf(Not IsDBNull(drTRABAJADOR(0)("COMP_EJECUTIVA")), drTRABAJADOR(0)("COMP_EJECUTIVA"), False)
                    End If

                    '-------------------------------------------------------------------------------------
                    If mCOM_ESPECIAL Then
                        ' InStr is a substring test, so a department or position key matches if it
                        ' appears anywhere in the parameter string. Exiting here skips setting
                        ' Exento and Gravado.
                        If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR_.ClaveDepartamento.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR_.ClavePuesto.Trim) <> 0 Then Exit Function
                        mSALDO_DIAS = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total
                        mPERIODO_DT = mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("DPEND").Total
                        dblDiasCom = mCONCEPTOS_("DAUS").Total
                        ' Days paid = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at zero
                        ' so a net absence cannot produce a negative amount.
                        mDIAS_PERIODO = mCONCEPTOS_("DVIG").Total + mPERIODO_DT - dblDiasCom
                        mDIAS_PERIODO += mCONCEPTOS_("DIASO").Total
                        If mDIAS_PERIODO <= 0 Then mDIAS_PERIODO = 0
                        mPJE = 0.13
                        Dim mValorExcento As Double
                        ' This simplifies to SM × 1.3 × days, which is 13% of ten minimum wages
                        ' per day. The worker amount is 13% of the daily wage per day, so the cap
                        ' only binds when SueldoDiario is above ten minimum wages. For example,
                        ' with SM = 200 and 15 days the cap is 3900: a wage of 1000 gives 1950,
                        ' while a wage of 3000 gives 5850, which is cut to 3900.
                        mValorExcento = (mSM * 10) * 30 * 0.13 / 30 * mDIAS_PERIODO
                        mTOTAL = (mTRABAJADOR_.SueldoDiario * (0.13) * mDIAS_PERIODO)
                        If mTOTAL > mValorExcento Then mTOTAL = mValorExcento
                        ' Cap2 keeps the computed amount alongside Total.
                        mCONCEPTOS("13").Cap2 = mTOTAL

                        mCONCEPTOS_("13").Total = mTOTAL
                    End If

                End If
                ' The whole amount is taxable, and unlike the other concepts it is not added to
                ' PGR1 here.
                mCONCEPTOS_("13").Exento = 0
                mCONCEPTOS_("13").Gravado = mTOTAL

            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 12: Cap1 when captured, otherwise the existing Total, all taxable
    ''' and added to PGR1.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            ' Aqui se calcula el CONCEPTO 13-A
            ' POR TRABAJADOR
            '---------------
            If mCONCEPTOS_("13A").Capturado Then mCONCEPTOS_("13A").Total = mCONCEPTOS_("13A").Cap1
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("13A").Total
            mCONCEPTOS_("13A").Exento = 0
            mCONCEPTOS_("13A").Gravado = mCONCEPTOS_("13A").Total - mCONCEPTOS_("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Here the trigger is a non-zero Cap1 rather than the Capturado flag.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            ' Aqui se calcula el CONCEPTO 14 - COMPENSACION RENTA
            ' POR TRABAJADOR
            '---------------
            If mCONCEPTOS_("14").Cap1 <> 0 Then mCONCEPTOS_("14").Total = mCONCEPTOS_("14").Cap1
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("14").Total
            mCONCEPTOS_("14").Exento = 0
            mCONCEPTOS_("14").Gravado = mCONCEPTOS_("14").Total - mCONCEPTOS_("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double shifts: both branches give Cap1 × daily wage × 2, which is zero when Cap1 is zero.
    ''' Cap2 is then added as a flat extra, so Cap1 = 2, SueldoDiario = 500 and Cap2 = 100 give
    ''' 2100.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("15").Capturado Then
                If mCONCEPTOS_("15").Cap1 <> 0 Then
                    mCONCEPTOS_("15").Total = mCONCEPTOS_("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCEPTOS_("15").Total = 0
                End If
            Else
                mCONCEPTOS_("15").Total = mCONCEPTOS_("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            mCONCEPTOS_("15").Total += mCONCEPTOS_("15").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("15").Total
            mCONCEPTOS_("15").Exento = 0
            mCONCEPTOS_("15").Gravado = mCONCEPTOS_("15").Total - mCONCEPTOS_("15").Exento


        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 replaces Total only when captured. Cap2 is always added on top, so an uncaptured
    ''' concept grows by Cap2 on each call.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("16").Capturado Then mCONCEPTOS_("16").Total = mCONCEPTOS_("16").Cap1
            mCONCEPTOS_("16").Total += mCONCEPTOS_("16").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("16").Total
            mCONCEPTOS_("16").Exento = 0
            mCONCEPTOS_("16").Gravado = mCONCEPTOS_("16").Total - mCONCEPTOS_("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same captured-amount-plus-Cap2 pattern as concept 16, fully taxable and added to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("16A").Capturado Then mCONCEPTOS_("16A").Total = mCONCEPTOS_("16A").Cap1
            mCONCEPTOS_("16A").Total += mCONCEPTOS_("16A").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("16A").Total
            mCONCEPTOS_("16A").Exento = 0
            mCONCEPTOS_("16A").Gravado = mCONCEPTOS_("16A").Total - mCONCEPTOS_("16A").Exento


        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same captured-amount-plus-Cap2 pattern as concept 16.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("16B").Capturado Then mCONCEPTOS_("16B").Total = mCONCEPTOS_("16B").Cap1
            mCONCEPTOS_("16B").Total += mCONCEPTOS_("16B").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("16B").Total

            mCONCEPTOS_("16B").Exento = 0
            mCONCEPTOS_("16B").Gravado = mCONCEPTOS_("16B").Total - mCONCEPTOS_("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-amount-plus-Cap2 pattern as concept 16.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("17B").Capturado Then mCONCEPTOS_("17B").Total = mCONCEPTOS_("17B").Cap1
            mCONCEPTOS_("17B").Total += mCONCEPTOS_("17B").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("17B").Total
            mCONCEPTOS_("17B").Exento = 0
            mCONCEPTOS_("17B").Gravado = mCONCEPTOS_("17B").Total - mCONCEPTOS_("17B").Exento


        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Worked holiday: Cap1 days at double the daily wage plus the flat Cap2. The full Total goes
    ''' to PGR1, including the part later marked exempt.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mSM1 As Double
        Dim mPERIODO_ As CLS_PERIODO
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mSM1 = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
            mCONCEPTOS_("17").Total = (mCONCEPTOS_("17").Cap1 * mTRABAJADOR_.SueldoDiario * 2) + mCONCEPTOS_("17").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("17").Total
            mCONCEPTOS_("17").Exento = 0
            ' Half the amount is exempt, capped at five minimum wages when fewer than 2 days were
            ' worked and ten otherwise. With SM = 200, SueldoDiario = 400 and Cap1 = 1, Total 800
            ' gives 400 exempt. With SueldoDiario = 1000 and Cap1 = 3, Total 6000 gives 2000
            ' exempt and 4000 taxed.
            If mCONCEPTOS_("17").Cap1 < 2 Then
                If (mCONCEPTOS_("17").Total / 2) > (mSM1 * 5) Then
                    mCONCEPTOS_("17").Exento = (mSM1 * 5)
                Else
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                End If
            Else
                If (mCONCEPTOS_("17").Total / 2) > (mSM1 * 10) Then
                    mCONCEPTOS_("17").Exento = (mSM1 * 10)
                Else
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                End If
            End If
            ' EX17 is assigned, not accumulated, and p_10C later reads this concept's Exento.
            mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Exento
            mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worked rest day, computed exactly like concept 17 (double pay plus Cap2, half exempt up to
    ''' five or ten minimum wages). The result goes to EX18, which p_10C also reads.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mSM1 As Double
        Dim mPERIODO_ As CLS_PERIODO
        Try
            'DESCANSO_TRABAJADO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mSM1 = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)

            ' Aqui se calcula el CONCEPTO 18 - DESCANSOS TRABAJADOS
            ' POR TRABAJADOR
            '---------------
            mCONCEPTOS_("18").Total = (mCONCEPTOS_("18").Cap1 * mTRABAJADOR_.SueldoDiario * 2) + mCONCEPTOS_("18").Cap2
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("18").Total
            mCONCEPTOS_("18").Exento = 0
            If mCONCEPTOS_("18").Cap1 < 2 Then
                If (mCONCEPTOS_("18").Total / 2) > (mSM1 * 5) Then
                    mCONCEPTOS_("18").Exento = (mSM1 * 5)
                Else
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                End If
            Else
                If (mCONCEPTOS_("18").Total / 2) > (mSM1 * 10) Then
                    mCONCEPTOS_("18").Exento = (mSM1 * 10)
                Else
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                End If
            End If
            mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Exento
            mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mSM1 As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim mDIAS As Double
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS
            ' Aqui se calcula el CONCEPTO 19 - PRIMA DOMINICAL
            ' POR TRABAJADOR
            '---------------
            mDIAS = mCONCEPTOS_("DVIG").Total - mCONCEPTOS_("DAUS").Total
            If mDIAS <> 0 Then
                If mCONCEPTOS_("19").Cap1 <> 0 Or mCONCEPTOS_("19").Cap2 <> 0 Or mCONCEPTOS_("19").Cap3 <> 0 Or mCONCEPTOS_("19").Capturado Then
                    ' Priority is Cap3, then Cap2, then Cap1. Cap3 is used as the rate on Cap2
                    ' Sundays. Cap2 alone and Cap1 use the PrimaDominical parameter. A captured
                    ' concept with all three at zero takes no branch and keeps its old values.
                    If mCONCEPTOS_("19").Cap3 <> 0 Then
                        mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR_.SueldoDiario * mCONCEPTOS_("19").Cap3
                        mSM1 = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        ' One minimum wage per Sunday is exempt. Only the excess goes into PGR1,
                        ' unlike the other concepts, which add their whole Total.
                        If mCONCEPTOS_("19").Total > (mSM1 * mCONCEPTOS_("19").Cap2) Then
                            mCONCEPTOS_("EX19").Total = (mSM1 * mCONCEPTOS_("19").Cap2)
                            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("19").Total - (mSM1 * mCONCEPTOS_("19").Cap2)
                            mCONCEPTOS_("19").Exento = (mSM1 * mCONCEPTOS_("19").Cap2)
                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                        Else
                            mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                            mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                        End If
                    ElseIf mCONCEPTOS_("19").Cap2 <> 0 Then
                        mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                        mSM1 = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        If mCONCEPTOS_("19").Total > (mSM1 * mCONCEPTOS_("19").Cap2) Then
                            mCONCEPTOS_("EX19").Total = (mSM1 * mCONCEPTOS_("19").Cap2)
                            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("19").Total - (mSM1 * mCONCEPTOS_("19").Cap2)
                            mCONCEPTOS_("19").Exento = (mSM1 * mCONCEPTOS_("19").Cap2)
                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                        Else
                            mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                            mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                        End If
                    ElseIf mCONCEPTOS_("19").Cap1 <> 0 Then
                        ' These exclusions apply only to the Cap1 path. Exiting skips the final
                        ' EXEN accumulation as well as the computation.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR_.TipoTrabajador.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR_.ClaveDepartamento.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR_.ClavePuesto.Trim) <> 0 Then Exit Function
                        If mTRABAJADOR_.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR_.Descanso2.Trim = "DOMINGO" Then Exit Function
                        ' For example, with Cap1 = 2, SueldoDiario = 500 and PrimaDominical =
                        ' 0.25, Total is 250. With SM = 200 the exempt limit is 400, so all of it
                        ' is exempt and PGR1 is unchanged. A wage of 2000 gives 1000, of which 400
                        ' is exempt and 600 is added to PGR1.
                        mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap1 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                        mSM1 = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        If mCONCEPTOS_("19").Total > (mSM1 * mCONCEPTOS_("19").Cap1) Then
                            mCONCEPTOS_("EX19").Total = (mSM1 * mCONCEPTOS_("19").Cap1)
                            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("19").Total - (mSM1 * mCONCEPTOS_("19").Cap1)
                            mCONCEPTOS_("19").Exento = (mSM1 * mCONCEPTOS_("19").Cap1)
                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                        Else
                            mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                            mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                        End If
                    End If
                End If
            End If
            mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay is days × daily wage, with days taken from the first non-zero of Cap1, Cap2 and
    ''' Cap3, or else from the DVAC total. If none applies, Total keeps its previous value.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer
        Dim mValor As String
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            ' Aqui se calcula el CONCEPTO 20 - VACACIONES
            ' POR TRABAJADOR
            '---------------
            If mCONCEPTOS_("20").Cap1 <> 0 Then
                mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap1 * mTRABAJADOR_.SueldoDiario
                ' The Cap1 path copies the days into DVAC.Cap1, and the DVAC path copies them back
                ' into Cap1, so both entries show the same day count.
                mCONCEPTOS_("DVAC").Cap1 = mCONCEPTOS_("20").Cap1
            ElseIf mCONCEPTOS_("20").Cap2 <> 0 Then
                mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTOS_("20").Cap3 <> 0 Then
                mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTOS_("DVAC").Total > 0 Then
                mCONCEPTOS_("20").Total = mTRABAJADOR_.SueldoDiario * mCONCEPTOS_("DVAC").Total
                mCONCEPTOS_("20").Cap1 = mCONCEPTOS_("DVAC").Total
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("20").Total
            mCONCEPTOS_("20").Exento = 0
            mCONCEPTOS_("20").Gravado = mCONCEPTOS_("20").Total - mCONCEPTOS_("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation for the payroll: the yearly vacation days from the integration table
    ''' are spread per calendar day and paid for the days in DNOM plus DPEND.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAdicionar As Integer = 0
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mDiasMes, mAntigu As Integer
        Dim mPERIODO_ As CLS_PERIODO
        Dim drDato() As DataRow

        Dim mDiasVacaciones As Integer
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mDiasProporcion, mPorPrima As Double
        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            mAdicionar = 0
            ' One extra day is paid only in a 31-day month, for a category starting with Q, on the
            ' period that closes the month, for a worker type starting with C, and only when
            ' PagoConfianza is on.
            If mDiasMes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mAdicionar = 1
            ' Seniority is the year of service the worker is in: completed years plus one.
            ' Someone hired in December with a period ending the next January gets 1.
            mAntigu = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup uses the worker type and the seniority year, with seniority compared as a
            ' quoted value. With no matching row, the proportion stays 0 and the concept pays
            ' nothing.
            drDato = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntigu & "'")
            'Escodio los valoresde vacacaiones en la tabla de vacaciones foxpro
            'por el de vacaciones creado en la BAse de datos SQL 
            'Inicializo variables 
            mDiasVacaciones = 0 : mDiasProporcion = 0 : mPorPrima = 0
            If drDato.Length > 0 Then
                mDiasVacaciones = drDato(0).Item("dias_vacaciones")
                mPorPrima = drDato(0).Item("porcentaje_prima")
                ' Division with / yields a Double, so 12 vacation days give 12/365 per day rather
                ' than zero.
                mDiasProporcion = mDiasVacaciones / 365
            End If
            ' Concept 21 is marked captured with this proportion even when no table row matched,
            ' so its own calculation sees it as captured input.
            mCONCEPTOS_("21").Cap1 = mDiasProporcion
            mCONCEPTOS_("21").Capturado = True

            mCONCEPTOS_("20A").Cap1 = mDiasProporcion
            ' For example, a proportion of 12/365, 15 DNOM days, 0 DPEND, the extra day and
            ' SueldoDiario = 365 give 12/365 × 16 × 365 = 192. This method does not add the amount
            ' to PGR1 and does not set Exento or Gravado.
            mCONCEPTOS_("20A").Total = (mDiasProporcion * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + mAdicionar)) * mTRABAJADOR_.SueldoDiario
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
