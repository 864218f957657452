' Computes payroll concept amounts for one worker and period, writing Total, Exento and Gravado
' onto entries of a concept collection keyed by code strings such as "10A" or "17". Most
' procedures take a captured amount (Cap1, Cap2) or derive one from SueldoDiario, often add it to
' the running "PGR1" total, and then split it into exempt and taxed parts. Exempt caps are
' multiples of a daily base chosen per concept between gPARAMS02.UMA_Diario and
' gPARAMS02.SalarioMinimoDf. Some procedures read Exento values that other concepts have already
' written (10C reads 10, 17 and 18), so those must run first. Any exception is caught and shown in
' a message box naming the procedure.
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array: slot 0 is the gross amount at double daily wage, slot 1 the
    ''' exempt part for this call, slot 2 the taxed part, and slot 3 the running exempt total
    ''' including AcumEx. The cap is SM * 5 * nExentos. For example, with SueldoDiario 300, Dias 1,
    ''' SM 100, nExentos 1 and AcumEx 0, the cap is 500, slot 0 is 600, and slots 1, 2 and 3 are
    ''' each 300.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO

            Dim result(4) As Double
            ' When Dias is zero or negative, the method returns every slot at zero.
            If Dias > 0 Then
                Dim SM As Double
                ' ExentoUMA chooses only the base for the cap; the low-wage test below always
                ' compares against SalarioMinimoDf.
                SM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DescansoExento As Double
                DescansoExento = SM * 5 * nExentos
                result(0) = F.SueldoDiario * 2 * Dias
                ' At or below SalarioMinimoDf, the whole amount is exempt and slot 2 stays zero.
                If F.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    result(1) = result(0)
                    result(3) = result(0)
                Else
                    ' Above that wage, half the amount is exempt, up to the cap; the rest is
                    ' taxed.
                    If result(0) / 2 <= DescansoExento Then
                        result(1) = result(0) / 2
                        result(2) = result(0) / 2
                        result(3) = result(0) / 2
                    Else
                        result(1) = DescansoExento
                        result(2) = result(0) - DescansoExento
                        result(3) = DescansoExento
                    End If
                End If
                ' Keeps the accumulated exemption within the cap. Continuing the example with
                ' AcumEx 250: 250 + 300 = 550 exceeds 500, so slot 1 becomes 250 and slot 3
                ' becomes 500. If AcumEx is already past the cap, slot 1 is floored at zero. Slot
                ' 2 is not recomputed here.
                If AcumEx + result(3) > DescansoExento Then
                    result(1) = DescansoExento - AcumEx
                    If result(1) < 0 Then
                        result(1) = 0
                    End If
                    result(3) = DescansoExento
                Else
                    result(3) = AcumEx + result(3)
                End If
            End If
            Return result
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same split and accumulation rules as SUB_DESCANSO_, except that the caller's
    ''' nExentos is replaced by Dias rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO

            Dim result(4) As Double
            If Dias > 0 Then
                Dim SM As Double
                SM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Any fractional part counts as a whole day. Dias 2.5 gives 3 and Dias 2 gives 2,
                ' so with SM 100 the cap for 2.5 days is 100 * 5 * 3 = 1500.
                nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, (Decimal.Truncate(Dias) + 1), (Decimal.Truncate(Dias)))
                Dim DescansoExento As Double
                DescansoExento = SM * 5 * nExentos
                result(0) = F.SueldoDiario * 2 * Dias
                If F.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    result(1) = result(0)
                    result(3) = result(0)
                Else
                    If result(0) / 2 <= DescansoExento Then
                        result(1) = result(0) / 2
                        result(2) = result(0) / 2
                        result(3) = result(0) / 2
                    Else
                        result(1) = DescansoExento
                        result(2) = result(0) - DescansoExento
                        result(3) = DescansoExento
                    End If
                End If
                If AcumEx + result(3) > DescansoExento Then
                    result(1) = DescansoExento - AcumEx
                    If result(1) < 0 Then
                        result(1) = 0
                    End If
                    result(3) = DescansoExento
                Else
                    result(3) = AcumEx + result(3)
                End If
            End If
            Return result
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise Total keeps whatever it held on entry. The amount
    ''' is always fully taxed.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("10A").Capturado Then
                C("10A").Total = C("10A").Cap1
            End If

            ' The amount is added to PGR1 on every call, whether or not it was captured, so each
            ' calculation must call this only once.
            C("PGR1").Total += C("10A").Total

            C("10A").Exento = 0
            C("10A").Gravado = C("10A").Total - C("10A").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when 10C is captured. Cap1 is multiplied by a seventh of the daily wage, doubled.
    ''' For example, Cap1 3 with SueldoDiario 700 gives 3 * 100 * 2 = 600. The exemption is split
    ''' against a weekly cap of SM * 5.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim p As CLS_PERIODO = mPERIODO
            Dim F As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            F = mTRABAJADOR

            If C("10C").Capturado Then
                C("10C").Total = C("10C").Cap1 * (F.SueldoDiario / 7) * 2
                C("10C").Exento = 0
                C("10C").Gravado = 0
                Dim SM As Double
                ' This concept picks its base by comparing AplicaUma with the text "SI".
                SM = IIf(C("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoSem As Double
                ExentoSem = SM * 5
                If C("10C").Total <> 0 Then
                    Dim ExentoAcum As Double
                    ' Unlike the private helpers, the low-wage test here compares against the
                    ' chosen base SM itself.
                    If F.SueldoDiario <= SM Then
                        C("10C").Exento = C("10C").Total
                        C("10C").Gravado = 0
                    Else
                        If C("10C").Total / 2 <= ExentoSem Then
                            C("10C").Exento = C("10C").Total / 2
                            C("10C").Gravado = C("10C").Total / 2
                        Else
                            C("10C").Exento = ExentoSem
                            C("10C").Gravado = C("10C").Total - ExentoSem
                        End If
                        ' Relies on concepts 10, 17 and 18 having already set their Exento for
                        ' this period. With SM 100, the cap is 500; if they sum to 520, 10C
                        ' becomes fully taxed. The test is strict, so a sum of exactly 500 leaves
                        ' 10C's own exemption in place.
                        ExentoAcum = C("10").Exento + C("17").Exento + C("18").Exento
                        If ExentoAcum > ExentoSem Then
                            ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                            C("10C").Exento = 0
                            C("10C").Gravado = C("10C").Total
                        End If
                    End If
                    ' The exempt part is accumulated into both EX10 and EXEN, so these totals grow
                    ' with each call.
                    C("EX10").Total += C("10C").Exento
                    C("EXEN").Total += C("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total and is added to PGR1. Concept 12 is never exempt.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("12").Capturado Then
                C("12").Total = C("12").Cap1
            End If

            C("PGR1").Total += C("12").Total

            C("12").Exento = 0
            C("12").Gravado = C("12").Total - C("12").Exento


        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs only for the company keys listed below. A captured nonzero Cap1 is used directly. A
    ''' captured zero Cap1 with Cap3 = 1, or no capture at all, triggers the automatic calculation.
    ''' A captured zero Cap1 with any other Cap3 yields zero.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim F As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS

        Dim p As CLS_PERIODO
        Dim SM As Double
        Dim DiasP As Integer
        Dim Sueldo As Double

        Dim DIAS_VIGENTE As Double
        Dim DIAS_VACdel As Double = 0
        Dim DIAS_AUSENCIAS As Double = 0
        Dim Pct As Double
        Dim PRO13 As Double
        Dim ActualizaSaldos As Boolean = False


        Try
            p = mPERIODO
            F = mTRABAJADOR
            C = mCONCEPTOS
            SM = IIf(C("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            DiasP = p.Dias
            Sueldo = 0
            ' Total starts at zero, so any path that sets no amount leaves 13 at zero. For
            ' companies outside the list, Exento and Gravado are left untouched.
            C("13").Total = Sueldo

            If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                ' CAMBIOS PARA AGREGAR OPCION DE CAPTURAR EL MONTO, ademas debe seguir funcionando el proceso actual para el Calculo AUTOMATICO
                If mCONCEPTOS("13").Capturado Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        Sueldo = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            ActualizaSaldos = True
                        Else
                            Sueldo = 0
                            mCONCEPTOS("13").Total = Sueldo
                        End If
                    End If
                Else
                    ActualizaSaldos = True
                End If


                If ActualizaSaldos Then


                    ' Single quotes in the key are doubled so the value stays inside the
                    ' DataTable.Select filter literal.
                    Dim R As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                    Dim COMPENSACION_EJECUTIVA As Boolean = False

                    If R.Length > 0 Then
                        ' Only the first matching row is read. A DBNull or missing row counts as
                        ' false, so no automatic amount is computed.
                        COMPENSACION_EJECUTIVA = IIf(Not IsDBNull(R(0)("COMP_EJECUTIVA")), R(0)("COMP_EJECUTIVA"), False)
                    End If


                    If COMPENSACION_EJECUTIVA Then

                        ' InStr matches the key anywhere inside the parameter string. A match
                        ' exits immediately, skipping the Exento and Gravado assignments below.
                        If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) Then Exit Function

                        DIAS_VIGENTE = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total

                        ' Counted days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                        ' DIASO, and are floored at zero.
                        DIAS_VACdel = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total
                        DIAS_AUSENCIAS = mCONCEPTOS("DAUS").Total
                        DIAS_VIGENTE = mCONCEPTOS("DVIG").Total + DIAS_VACdel - DIAS_AUSENCIAS

                        DIAS_VIGENTE += mCONCEPTOS("DIASO").Total

                        If DIAS_VIGENTE <= 0 Then
                            DIAS_VIGENTE = 0
                        End If

                        Pct = 0.13

                        ' The cap simplifies to SM * 1.3 per counted day, and the lower of the two
                        ' amounts wins. With SM 100 and 15 days the cap is 1950; SueldoDiario 1200
                        ' gives 1200 * 0.13 * 15 = 2340, so 1950 is paid.
                        PRO13 = SM * 10 * 30 * 0.13 / 30 * DIAS_VIGENTE
                        Sueldo = mTRABAJADOR.SueldoDiario * 0.13 * DIAS_VIGENTE

                        If Sueldo > PRO13 Then
                            Sueldo = PRO13
                        End If

                        ' Cap2 stores the computed amount alongside Total.
                        mCONCEPTOS("13").Cap2 = Sueldo
                        mCONCEPTOS("13").Total = Sueldo
                    End If
                End If

                ' Whether captured or computed, the amount is fully taxed.
                mCONCEPTOS("13").Exento = 0
                mCONCEPTOS("13").Gravado = Sueldo
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, which is added to PGR1 and fully taxed.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("13A").Capturado Then
                C("13A").Total = C("13A").Cap1
            End If

            C("PGR1").Total += C("13A").Total

            C("13A").Exento = 0
            C("13A").Gravado = C("13A").Total - C("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a nonzero Cap1 rather than the Capturado flag; a zero Cap1 keeps the prior Total. The
    ''' result is added to PGR1 and fully taxed.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("14").Cap1 <> 0 Then
                C("14").Total = C("14").Cap1
            End If


            C("PGR1").Total += C("14").Total

            C("14").Exento = 0
            C("14").Gravado = C("14").Total - C("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts turns at double daily wage, and Cap2 is an extra amount added on top. For
    ''' example, Cap1 2 with SueldoDiario 400 and Cap2 100 gives 2 * 800 + 100 = 1700. A captured
    ''' zero Cap1 yields only Cap2.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("15").Capturado Then
                If C("15").Cap1 <> 0 Then
                    C("15").Total = C("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    C("15").Total = 0
                End If

            Else
                C("15").Total = C("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            C("15").Total += C("15").Cap2
            C("PGR1").Total += C("15").Total

            C("15").Exento = 0
            C("15").Gravado = C("15").Total - C("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 is treated as days at the daily wage; otherwise Cap2 is the amount. Without
    ''' capture, the existing Total is kept. The whole amount is exempt.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("16").Capturado Then
                If C("16").Cap1 <> 0 Then
                    C("16").Total = C("16").Cap1 * F.SueldoDiario
                Else
                    C("16").Total = C("16").Cap2
                End If
            End If

            C("16").Exento = C("16").Total
            C("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total. Cap2 is then added to whatever Total holds, so Total must be
    ''' at its starting value before the call. The result goes to PGR1 and is fully taxed.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If C("16A").Capturado Then
                C("16A").Total = C("16A").Cap1
            End If
            C("16A").Total += C("16A").Cap2

            C("PGR1").Total += C("16A").Total

            C("16A").Exento = 0
            C("16A").Gravado = C("16A").Total - C("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 16A: a captured Cap1 replaces Total, Cap2 is added on top, the result goes to
    ''' PGR1, and it is fully taxed.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("16B").Capturado Then
                C("16B").Total = C("16B").Cap1
            End If

            C("16B").Total += C("16B").Cap2

            C("PGR1").Total += C("16B").Total

            C("16B").Exento = 0
            C("16B").Gravado = C("16B").Total - C("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 16A and 16B, applied to concept 17B.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("17B").Capturado Then
                C("17B").Total = C("17B").Cap1
            End If

            C("17B").Total += C("17B").Cap2

            C("PGR1").Total += C("17B").Total

            C("17B").Exento = 0
            C("17B").Gravado = C("17B").Total - C("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is Cap1 days at double daily wage plus Cap2. Half is exempt, up to SM * 5 when Cap1 is
    ''' below 2, otherwise up to SM * 10. With SM 100: Cap1 1 and SueldoDiario 500 give Total 1000
    ''' and exempt 500. Cap1 3 gives Total 3000, exempt 1000 and taxed 2000.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim SM As Double
            SM = IIf(C("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            C("17").Total = C("17").Cap1 * F.SueldoDiario * 2 + C("17").Cap2
            C("PGR1").Total += C("17").Total
            C("17").Exento = 0
            If C("17").Cap1 < 2 Then
                If C("17").Total / 2 > SM * 5 Then
                    C("17").Exento = SM * 5
                Else
                    C("17").Exento = C("17").Total / 2
                End If
            Else
                If C("17").Total / 2 > SM * 10 Then
                    C("17").Exento = SM * 10
                Else
                    C("17").Exento = C("17").Total / 2
                End If
            End If
            ' EX17 is assigned, not accumulated, so it always holds only this call's exemption.
            C("EX17").Total = C("17").Exento
            C("17").Gravado = C("17").Total - C("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same formula and cap tiers as concept 17 to concept 18, and writes the exemption
    ''' to EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim F As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim SM As Double
            SM = IIf(C("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            C("18").Total = C("18").Cap1 * F.SueldoDiario * 2 + C("18").Cap2
            C("PGR1").Total += C("18").Total
            C("18").Exento = 0
            If C("18").Cap1 < 2 Then
                If C("18").Total / 2 > SM * 5 Then
                    C("18").Exento = SM * 5
                Else
                    C("18").Exento = C("18").Total / 2
                End If
            Else
                If C("18").Total / 2 > SM * 10 Then
                    C("18").Exento = SM * 10
                Else
                    C("18").Exento = C("18").Total / 2
                End If
            End If
            C("EX18").Total = C("18").Exento
            C("18").Gravado = C("18").Total - C("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs when Cap1 or Cap2 is nonzero or the concept is captured. If it is captured but both are
    ''' zero, nothing changes. A nonzero Cap2 takes priority and skips the exclusion checks. Each
    ''' counted Sunday exempts one daily base. For example, with Cap1 2, SueldoDiario 400,
    ''' PrimaDominical 0.25 and base 100, Total is 200, which equals the cap, so all 200 is exempt.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim F As CLS_TRABAJADORc
        Dim p As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Try
            F = mTRABAJADOR
            p = mPERIODO
            C = mCONCEPTOS
            If C("19").Cap1 <> 0 Or C("19").Cap2 <> 0 Or C("19").Capturado Then
                If C("19").Cap2 <> 0 Then
                    C("19").Total = C("19").Cap2 * F.SueldoDiario * gPARAMS02.PrimaDominical

                    'valor prima dominial
                    Dim ExentoPrima As Double
                    ' This concept chooses its base from the Exento_UMA flag rather than
                    ' AplicaUma.
                    ExentoPrima = IIf(C("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If C("19").Total > ExentoPrima * C("19").Cap2 Then
                        C("EX19").Total = ExentoPrima * C("19").Cap2
                        C("19").Exento = ExentoPrima * C("19").Cap2
                        C("19").Gravado = C("19").Total - C("19").Exento
                    Else
                        C("EX19").Total = C("19").Total
                        C("19").Exento = C("19").Total
                        C("19").Gravado = C("19").Total - C("19").Exento
                    End If
                Else
                    If C("19").Cap1 <> 0 Then
                        ' Each key is wrapped in commas, so it matches only a list entry bounded
                        ' by commas on both sides. The parameter list therefore needs leading and
                        ' trailing commas for its first and last entries to match. On a match,
                        ' Capturado is cleared and Total, Exento and Gravado keep their prior
                        ' values.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + F.TipoTrabajador.Trim + ",") Then
                            C("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + F.ClaveDepartamento.Trim + ",") Then
                            C("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + F.ClavePuesto.Trim + ",") Then
                            C("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose first or second rest day is exactly "DOMINGO" gets no
                        ' premium through the Cap1 path.
                        If F.Descanso1.Trim = "DOMINGO" Or F.Descanso2.Trim = "DOMINGO" Then
                            C("19").Capturado = False
                            Exit Function
                        End If
                        C("19").Total = C("19").Cap1 * F.SueldoDiario * gPARAMS02.PrimaDominical

                        'valor prima dominial
                        Dim ExentoPrima As Double
                        ExentoPrima = IIf(C("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If C("19").Total > ExentoPrima * C("19").Cap1 Then
                            C("EX19").Total = ExentoPrima * C("19").Cap1
                            C("19").Exento = ExentoPrima * C("19").Cap1
                            C("19").Gravado = C("19").Total - C("19").Exento
                        Else
                            C("EX19").Total = C("19").Total
                            C("19").Exento = C("19").Total
                            C("19").Gravado = C("19").Total - C("19").Exento
                        End If


                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

End Class 'CLS_CRYSTAL_DRANORO
