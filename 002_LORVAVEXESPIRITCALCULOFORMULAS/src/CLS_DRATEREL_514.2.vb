' Computes, for one worker, the amount of each payroll concept held in a concept collection looked
' up by code. For each concept it sets Total from the captured fields (Capturado, Cap1, Cap2,
' Cap3) and the worker's SueldoDiario, splits it into Exento and Gravado, and adds the result into
' summary entries such as PGR1, EX10, EX17, EX18, EX19 and EXEN. Exemption caps come from the
' shared gPARAMS02 values, either UMA_Diario or SalarioMinimoDf, times a multiple of days. Several
' formulas read entries that other formulas fill (10C reads the exempt parts of 10, 17 and 18; 13
' reads the day totals DVIG, DVAC, DAUS and others), so call order matters. Errors are shown in a
' message box and not rethrown.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array: 0 is double pay (SueldoDiario × 2 × Dias), 1 is the exempt part
    ''' for this call, 2 is the taxable part, 3 is the running exemption after AcumEx, and 4 is
    ''' never set. Example: SueldoDiario 300, Dias 2, base 100, nExentos 1 gives Totales(0)=1200 and
    ''' Exen=500; half is 600 &gt; 500, so exempt 500, taxable 700. With AcumEx 200, slot 1 drops to
    ''' 300 and slot 3 stays at 500. When Dias ≤ 0 all slots stay 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal Dias As Double, _
    ByVal MontoAnterior As Double, _
    ByVal nExentos As Double, _
    ByVal AcumEx As Double, _
    ByVal ExentoUMA As Boolean _
    ) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCAT_PERIODO As CLS_PERIODO
            Dim SALARIO_ As Double
            Dim Exen As Double
            Dim Totales(4) As Double
            mTRAB = mTRABAJADOR
            mCAT_PERIODO = mPERIODO

            If Dias > 0 Then
                ' The exemption base may be UMA or minimum wage, but the low-wage test below
                ' always compares against SalarioMinimoDf whatever ExentoUMA says.
                SALARIO_ = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Exen = SALARIO_ * 5 * nExentos

                Totales(0) = mTRAB.SueldoDiario * 2 * Dias

                ' A worker at or below the minimum gets the whole double pay as exempt, and slot 2
                ' stays 0, before the accumulated cap below is applied.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Totales(1) = Totales(0)
                    Totales(3) = Totales(0)  'EXENTOS
                Else
                    ' Above the minimum, half the pay is the exempt candidate, limited to Exen.
                    ' The rest is taxable.
                    If Totales(0) / 2 <= Exen Then
                        Totales(1) = Totales(0) / 2
                        Totales(2) = Totales(0) / 2
                        Totales(3) = Totales(0) / 2
                    Else
                        Totales(1) = Exen
                        Totales(2) = Totales(0) - Exen
                        Totales(3) = Exen
                    End If
                End If

                ' Limits this call's exemption to the room left after AcumEx, never below zero,
                ' and keeps slot 3 as the running total capped at Exen. Slot 2 is not raised when
                ' slot 1 is reduced here.
                If AcumEx + Totales(3) > Exen Then
                    Totales(1) = Exen - AcumEx
                    If Totales(1) < 0 Then Totales(1) = 0
                    Totales(3) = Exen
                Else
                    Totales(3) = AcumEx + Totales(3)
                End If
            End If
            Return Totales
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same as SUB_DESCANSO_, except that the nExentos argument is replaced by Dias
    ''' rounded up to a whole number before the cap is computed.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal Dias As Double, _
    ByVal MontoAnterior As Double, _
    ByVal nExentos As Double, _
    ByVal AcumEx As Double, _
    ByVal ExentoUMA As Boolean _
    ) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCAT_PERIODO As CLS_PERIODO

            Dim SALARIO_ As Double
            Dim Exen As Double
            Dim Totales(4) As Double
            mTRAB = mTRABAJADOR
            mCAT_PERIODO = mPERIODO

            If Dias > 0 Then
                SALARIO_ = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'PARA LA EXENCION
                nExentos = IIf(Dias - CDbl(Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                ' nExentos is now the ceiling of Dias: Dias 2.5 gives Fix 2 plus a remainder of
                ' 0.5, so 3; Dias 2 gives 2. With base 100 and Dias 2.5, Exen = 100 × 5 × 3 =
                ' 1500.
                Exen = SALARIO_ * 5 * nExentos

                Totales(0) = mTRAB.SueldoDiario * 2 * Dias

                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Totales(1) = Totales(0)
                    Totales(3) = Totales(0)  'EXENTOS
                Else
                    If Totales(0) / 2 <= Exen Then
                        Totales(1) = Totales(0) / 2
                        Totales(2) = Totales(0) / 2
                        Totales(3) = Totales(0) / 2
                    Else
                        Totales(1) = Exen
                        Totales(2) = Totales(0) - Exen
                        Totales(3) = Exen
                    End If
                End If

                If AcumEx + Totales(3) > Exen Then
                    Totales(1) = Exen - AcumEx
                    If Totales(1) < 0 Then Totales(1) = 0
                    Totales(3) = Exen
                Else
                    Totales(3) = AcumEx + Totales(3)
                End If
            End If

            Return Totales
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes from Cap1 only when captured; otherwise the Total already present is kept. The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEP = mCONCEPTOS
            'CONCEPTO 10A 
            If mCONCEP("10A").Capturado = True Then mCONCEP("10A").Total = mCONCEP("10A").Cap1
            ' PGR1 is added to on every call, even when not captured, so running this twice for
            ' one worker counts 10A twice.
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("10A").Total
            mCONCEP("10A").Exento = 0
            mCONCEP("10A").Gravado = mCONCEP("10A").Total - mCONCEP("10A").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when 10C is captured; otherwise nothing is changed, and PGR1 is never added to
    ''' here. The low-wage test uses SALARIO_, which may be UMA, unlike the SUB_ helpers.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCAT_PERIODO As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            Dim SALARIO_ As Double
            Dim EXEN As Double
            Dim EXEN_OTROS As Double
            mCAT_PERIODO = mPERIODO
            mTRAB = mTRABAJADOR
            If mCONCEP("10C").Capturado = True Then
                ' Cap1 is used as a count of units at one seventh of the daily wage, doubled: Cap1
                ' 3 with SueldoDiario 350 gives 3 × 50 × 2 = 300.
                mCONCEP("10C").Total = mCONCEP("10C").Cap1 * (mTRAB.SueldoDiario / 7) * 2
                ' Clears both parts so that a zero Total leaves 10C at zero exempt and zero
                ' taxable.
                mCONCEP("10C").Exento = 0 : mCONCEP("10C").Gravado = 0
                SALARIO_ = IIf(mCONCEP("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                EXEN = SALARIO_ * 5
                If mCONCEP("10C").Total <> 0 Then

                    If mTRAB.SueldoDiario <= SALARIO_ Then
                        mCONCEP("10C").Exento = mCONCEP("10C").Total
                        mCONCEP("10C").Gravado = 0
                    Else
                        ' Example with base 100 (EXEN 500) and SueldoDiario above base: Total 800
                        ' gives exempt 400 and taxable 400; Total 1400 gives exempt 500 and
                        ' taxable 900.
                        If mCONCEP("10C").Total / 2 <= EXEN Then
                            mCONCEP("10C").Exento = mCONCEP("10C").Total / 2
                            mCONCEP("10C").Gravado = mCONCEP("10C").Total / 2
                        Else
                            mCONCEP("10C").Exento = EXEN
                            mCONCEP("10C").Gravado = mCONCEP("10C").Total - EXEN
                        End If
                        ' Reads whatever exempt values 10, 17 and 18 hold at this moment, so their
                        ' formulas need to have run first for this check to see current amounts.
                        EXEN_OTROS = mCONCEP("10").Exento + mCONCEP("17").Exento + mCONCEP("18").Exento
                        ' Only the 10C exempt and taxable parts are changed here, and only when the combined
                        ' 10, 17 and 18 exemptions exceed the 5× cap; the EX10 and EXEN totals
                        ' below take whatever value results.
                        If EXEN_OTROS > EXEN Then
                            mCONCEP("10C").Exento = 0
                            mCONCEP("10C").Gravado = mCONCEP("10C").Total
                        End If
                    End If

                    ' EX10 and EXEN are added to, not replaced, and only when Total is nonzero.
                    mCONCEP("EX10").Total = mCONCEP("EX10").Total + mCONCEP("10C").Exento
                    mCONCEP("EXEN").Total = mCONCEP("EXEN").Total + mCONCEP("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 10A: Cap1 when captured, added to PGR1 on every call, fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mCONCEP("12").Capturado = True Then mCONCEP("12").Total = mCONCEP("12").Cap1
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("12").Total
            mCONCEP("12").Exento = 0
            mCONCEP("12").Gravado = mCONCEP("12").Total - mCONCEP("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCAT_PERIODO As CLS_PERIODO
            Dim mCONCEP = mCONCEPTOS
            Dim SALARIO_ As Double
            Dim MESES_ As Integer
            Dim PERC_ As Double
            Dim PERC_DECEMBRE As Double

            Dim SDIAS As Double, DVAC As Double, AUSENT As Double

            Dim prPERCDIC_ As Double

            Dim CTRL_PAGO_PPTO As Boolean

            prPERCDIC_ = 0
            CTRL_PAGO_PPTO = False
            mTRAB = mTRABAJADOR
            mCAT_PERIODO = mPERIODO
            ' MESES_, PERC_DECEMBRE and Cap2 aside, the result for this concept is PERC_. Total is
            ' reset to 0 first, so workers outside the listed companies end with Total 0 and their
            ' Exento and Gravado untouched.
            SALARIO_ = IIf(mCONCEP("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            MESES_ = mCAT_PERIODO.Dias
            PERC_ = 0

            mCONCEP("13").Total = PERC_

            If mTRAB.ClaveCompania.Trim = "001" Or mTRAB.ClaveCompania.Trim = "002" Or
                    mTRAB.ClaveCompania.Trim = "003" Or mTRAB.ClaveCompania.Trim = "004" Or
                     mTRAB.ClaveCompania.Trim = "005" Then

                ' Captured with a nonzero Cap1 pays Cap1. Captured with Cap1 0 and Cap3 = 1 falls
                ' through to the computed payment. Captured with any other Cap3 pays 0. Not
                ' captured always goes to the computed payment.
                If mCONCEPTOS("13").Capturado = True Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        PERC_ = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            CTRL_PAGO_PPTO = True
                        Else
                            PERC_ = 0
                            mCONCEPTOS("13").Total = PERC_
                        End If
                    End If
                Else : CTRL_PAGO_PPTO = True
                End If

                If CTRL_PAGO_PPTO = True Then
                    ' Looks up the worker's row in gdtDATOsEXTRAS by trimmed worker key. Only the
                    ' first match is read; no row or a DBNull COMP_EJECUTIVA means no computed
                    ' payment.
                    Dim CollectionTB_DatoExtraTrab = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "'")
                    Dim PAGO_CE_ = False
                    If CollectionTB_DatoExtraTrab.Length > 0 Then PAGO_CE_ = IIf(Not IsDBNull(CollectionTB_DatoExtraTrab(0)("COMP_EJECUTIVA")), CollectionTB_DatoExtraTrab(0)("COMP_EJECUTIVA"), False)
                    If PAGO_CE_ = True Then

                        ' Only a whole entry of the list matches. Leaving here keeps Total at
                        ' the 0 set above and leaves Exento and Gravado as they were.
                        If mTRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        ' Example: NoPagaFondoPuesto "A1, B2" becomes ",A1,B2,", which contains
                        ' ",B2," but not ",B,", so position B2 exits and B does not.
                        If mTRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        'calcula BONO
                        SDIAS = mCONCEP("DVIG").Total + mCONCEP("DVAC").Total + mCONCEP("SEPD").Total

                        ' Groups the DVAC, DIASC and DPEND day totals so they count together
                        ' toward the paid days.
                        DVAC = (mCONCEP("DVAC").Total + mCONCEP("DIASC").Total + mCONCEP("DPEND").Total)

                        AUSENT = mCONCEP("DAUS").Total
                        ' Paid days = DVIG + that group − DAUS, then plus DIASO, and floored at 0.
                        ' Example: DVIG 15, group 2, DAUS 1, DIASO 0 gives 16.
                        SDIAS = mCONCEP("DVIG").Total + DVAC - AUSENT
                        SDIAS = SDIAS + mCONCEP("DIASO").Total
                        If SDIAS <= 0 Then SDIAS = 0
                        PERC_DECEMBRE = 0.13
                        ' The cap reduces to SALARIO_ × 1.3 per day. Example: base 100 and 15 days
                        ' give a cap of 1950. SueldoDiario 500 gives 975 (kept), while
                        ' SueldoDiario 1500 gives 2925 and is cut to 1950.
                        prPERCDIC_ = SALARIO_ * 10 * 30 * 0.13 / 30 * SDIAS
                        PERC_ = mTRAB.SueldoDiario * 0.13 * SDIAS

                        If PERC_ > prPERCDIC_ Then PERC_ = prPERCDIC_
                        ' Cap2 keeps the computed amount alongside Total; this concept is never
                        ' added to PGR1.
                        mCONCEPTOS("13").Cap2 = PERC_
                        mCONCEPTOS("13").Total = PERC_
                    End If
                End If

                ' Reached for the listed companies unless a department or position exit happened;
                ' the whole PERC_ is taxable, and it is 0 on the paths that computed nothing.
                mCONCEPTOS("13").Exento = 0
                mCONCEPTOS("13").Gravado = PERC_

            End If


        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 10A for 13A: Cap1 when captured, added to PGR1 on every call, fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mCONCEPTOS("13A").Capturado = True Then mCONCEPTOS("13A").Total = mCONCEPTOS("13A").Cap1
            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("13A").Total
            mCONCEPTOS("13A").Exento = 0
            mCONCEPTOS("13A").Gravado = mCONCEPTOS("13A").Total - mCONCEPTOS("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the others, this one tests Cap1 &lt;&gt; 0 instead of Capturado; a zero Cap1 keeps
    ''' the previous Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mConcepTos("14").Cap1 <> 0 Then mConcepTos("14").Total = mConcepTos("14").Cap1
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("14").Total
            mCONCEP("14").Exento = 0
            mCONCEP("14").Gravado = mCONCEP("14").Total - mCONCEP("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total = Cap1 × SueldoDiario × 2 + Cap2. Both Capturado branches yield the same value, since
    ''' Cap1 0 gives 0 either way. Example: Cap1 2, SueldoDiario 400, Cap2 100 gives 1700, fully
    ''' taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEP = mCONCEPTOS

            If mCONCEP("15").Capturado = True Then
                If mCONCEP("15").Cap1 <> 0 Then
                    mCONCEP("15").Total = mCONCEP("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCEP("15").Total = 0
                End If
            Else
                mCONCEP("15").Total = mCONCEP("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            mCONCEP("15").Total = mCONCEP("15").Total + mCONCEP("15").Cap2
            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEP("15").Total
            mCONCEP("15").Exento = 0
            mCONCEP("15").Gravado = mCONCEP("15").Total - mCONCEP("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function


    ' ****************************************************************************************************
    '                               FORMULAS COMPENSACION
    ' ****************************************************************************************************

    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, a nonzero Cap1 counts days at SueldoDiario, otherwise Cap2 is the amount.
        ' When not captured, the existing Total is kept. The whole Total is exempt, and PGR1 is
        ' not touched.
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mCONCEP("16").Capturado = True Then
                If mCONCEP("16").Cap1 <> 0 Then
                    mCONCEP("16").Total = mCONCEP("16").Cap1 * mTRAB.SueldoDiario
                Else
                    mCONCEP("16").Total = mCONCEP("16").Cap2
                End If
            End If

            mCONCEP("16").Exento = mCONCEP("16").Total
            mCONCEP("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 (when captured) plus Cap2. When not captured, Cap2 is added to whatever Total
    ''' already holds. Added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mCONCEP("16A").Capturado = True Then mCONCEP("16A").Total = mCONCEP("16A").Cap1
            mCONCEP("16A").Total = mCONCEP("16A").Total + mCONCEP("16A").Cap2
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("16A").Total
            mCONCEP("16A").Exento = 0
            mCONCEP("16A").Gravado = mCONCEP("16A").Total - mCONCEP("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 16A for 16B: Cap1 when captured, plus Cap2, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mCONCEP("16B").Capturado = True Then mCONCEP("16B").Total = mCONCEP("16B").Cap1
            mCONCEP("16B").Total = mCONCEP("16B").Total + mCONCEP("16B").Cap2
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("16B").Total
            mCONCEP("16B").Exento = 0
            mCONCEP("16B").Gravado = mCONCEP("16B").Total - mCONCEP("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as 16A for 17B: Cap1 when captured, plus Cap2, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mCONCEP("17B").Capturado = True Then mCONCEP("17B").Total = mCONCEP("17B").Cap1
            mCONCEP("17B").Total = mCONCEP("17B").Total + mCONCEP("17B").Cap2
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("17B").Total
            mCONCEP("17B").Exento = 0
            mCONCEP("17B").Gravado = mCONCEP("17B").Total - mCONCEP("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is always recomputed as Cap1 × SueldoDiario × 2 + Cap2. Half is exempt, capped at 5 ×
    ''' base when Cap1 &lt; 2 and at 10 × base otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            Dim mCAT_PERIODO As CLS_PERIODO
            Dim SALARIO_ As Double
            mTRAB = mTRABAJADOR
            mCAT_PERIODO = mPERIODO

            SALARIO_ = IIf(mCONCEP("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCONCEP("17").Total = (mCONCEP("17").Cap1 * mTRAB.SueldoDiario * 2) + mCONCEP("17").Cap2
            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("17").Total
            mCONCEP("17").Exento = 0
            ' Example with base 100 and SueldoDiario 400. Cap1 1 gives Total 800, half 400 ≤ 500,
            ' so exempt 400. Cap1 3 gives Total 2400, half 1200 > 1000, so exempt 1000 and taxable
            ' 1400.
            If mCONCEP("17").Cap1 < 2 Then
                If mCONCEP("17").Total / 2 > SALARIO_ * 5 Then
                    mCONCEP("17").Exento = SALARIO_ * 5
                Else
                    mCONCEP("17").Exento = mCONCEP("17").Total / 2
                End If
            Else
                If mCONCEP("17").Total / 2 > SALARIO_ * 10 Then
                    mCONCEP("17").Exento = SALARIO_ * 10
                Else
                    mCONCEP("17").Exento = mCONCEP("17").Total / 2
                End If
            End If

            ' EX17 is overwritten with this concept's exemption rather than accumulated; p_10C
            ' later reads 17's Exento.
            mCONCEP("EX17").Total = mCONCEP("17").Exento
            mCONCEP("17").Gravado = mCONCEP("17").Total - mCONCEP("17").Exento


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as concept 17, applied to 18 and written to EX18; p_10C also reads 18's Exento.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP = mCONCEPTOS
            Dim mCAT_PERIODO As CLS_PERIODO
            Dim SALARIO_ As Double

            mTRAB = mTRABAJADOR
            mCAT_PERIODO = mPERIODO

            SALARIO_ = IIf(mCONCEP("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCONCEP("18").Total = (mCONCEP("18").Cap1 * mTRAB.SueldoDiario * 2) + mCONCEP("18").Cap2

            mCONCEP("PGR1").Total = mCONCEP("PGR1").Total + mCONCEP("18").Total

            mCONCEP("18").Exento = 0
            If mCONCEP("18").Cap1 < 2 Then
                If mCONCEP("18").Total / 2 > SALARIO_ * 5 Then
                    mCONCEP("18").Exento = SALARIO_ * 5
                Else
                    mCONCEP("18").Exento = mCONCEP("18").Total / 2
                End If
            Else
                If mCONCEP("18").Total / 2 > SALARIO_ * 10 Then
                    mCONCEP("18").Exento = SALARIO_ * 10
                Else
                    mCONCEP("18").Exento = mCONCEP("18").Total / 2
                End If
            End If

            mCONCEP("EX18").Total = mCONCEP("18").Exento

            mCONCEP("18").Gravado = mCONCEP("18").Total - mCONCEP("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 takes priority over Cap1 and skips the exclusion and rest-day checks. The exemption is
    ''' base × day count, so the whole Total is exempt when it is within that. This concept is not
    ''' added to PGR1, and its base flag is Exento_UMA rather than AplicaUma.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCAT_PERIODO As CLS_PERIODO
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim SALARIO_ As Double

            mTRAB = mTRABAJADOR
            mCAT_PERIODO = mPERIODO
            mCONCEP = mCONCEPTOS
            ' Captured with both counts zero enters here but changes nothing.
            If mCONCEP("19").Cap1 <> 0 Or mCONCEP("19").Cap2 <> 0 Or mCONCEP("19").Capturado = True Then
                If mCONCEP("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 500, PrimaDominical 0.25 gives Total 250; base
                    ' 100 caps the exemption at 200, so taxable is 50.
                    mCONCEP("19").Total = mCONCEP("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    SALARIO_ = IIf(mCONCEP("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEP("19").Total > SALARIO_ * mCONCEP("19").Cap2 Then
                        mCONCEP("EX19").Total = SALARIO_ * mCONCEP("19").Cap2
                        mCONCEP("19").Exento = SALARIO_ * mCONCEP("19").Cap2
                        mCONCEP("19").Gravado = mCONCEP("19").Total - mCONCEP("19").Exento
                    Else
                        mCONCEP("EX19").Total = mCONCEP("19").Total
                        mCONCEP("19").Exento = mCONCEP("19").Total
                        mCONCEP("19").Gravado = mCONCEP("19").Total - mCONCEP("19").Exento
                    End If
                Else
                    If mCONCEP("19").Cap1 <> 0 Then
                        ' These lists get no commas added around them, so an entry matches only
                        ' where the stored list itself has a comma on both sides of it. A match
                        ' clears Capturado and leaves Total as it was.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then
                            mCONCEP("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                            mCONCEP("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then
                            mCONCEP("19").Capturado = False
                        Else
                            ' A worker whose rest day is Sunday is unmarked and leaves the Try at
                            ' once, so Total, Exento and EX19 keep their previous values.
                            If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then mCONCEP("19").Capturado = False : Exit Try
                            mCONCEP("19").Total = mCONCEP("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                            SALARIO_ = IIf(mCONCEP("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Same split as the Cap2 path, with Cap1 as the day count.
                            If mCONCEP("19").Total > SALARIO_ * mCONCEP("19").Cap1 Then
                                mCONCEP("EX19").Total = SALARIO_ * mCONCEP("19").Cap1
                                mCONCEP("19").Exento = SALARIO_ * mCONCEP("19").Cap1
                                mCONCEP("19").Gravado = mCONCEP("19").Total - mCONCEP("19").Exento
                            Else
                                mCONCEP("EX19").Total = mCONCEP("19").Total
                                mCONCEP("19").Exento = mCONCEP("19").Total
                                mCONCEP("19").Gravado = mCONCEP("19").Total - mCONCEP("19").Exento
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


End Class
