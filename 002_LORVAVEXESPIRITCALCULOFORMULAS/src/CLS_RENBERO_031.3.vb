' Computes payroll concept amounts for one worker and period. The public methods read captured
' inputs (Capturado, Cap1, Cap2, Cap3) from a shared concept collection and write Total, Exento
' and Gravado back into it. Several also add into accumulator items such as "PGR1", "EX10",
' "EXEN", "EX17", "EX18" and "EX19", so those sums depend on which methods run and how often.
' Exempt caps come from a daily base chosen per concept, either gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf. The 10C method reads the Exento of items 10, 17 and 18, so it only
' sees values already written there.
Imports System.Math
Imports Microsoft.VisualBasic.Strings
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES_GLOBALES
Imports System.Data.OleDb
Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns a five-slot array: [0] total pay of SueldoDiario*2*Dias, [1] exempt part, [2]
    ''' taxable part, [3] running exempt amount after this call; [4] is never set. The exempt cap is
    ''' base*5*nExentos, and AcumEx carries the exempt amount already granted so the cap is not
    ''' exceeded across calls. With Dias &lt;= 0 every slot stays 0. If an exception occurs, the
    ''' message is shown and the caller receives Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        'FUNCION ESPECIALIZADA PARA EL CALCULO DE UN DESCANSO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim msalario_exento As Double
        Dim mexento As Double
        Dim mVALOR(4) As Double
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO

            If Dias > 0 Then
                msalario_exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Example: a base of 100 and nExentos 1 give a cap of 500. A SueldoDiario of 500
                ' with Dias 2 gives a total of 2000; half of that (1000) is over the cap, so
                ' exempt is 500 and taxable is 1500.
                mexento = msalario_exento * 5 * nExentos
                mVALOR(0) = mTRABAJADOR_.SueldoDiario * 2 * Dias
                ' The low-wage test always uses SalarioMinimoDf, even when ExentoUMA chose the UMA
                ' base for the cap. In this branch the whole total is exempt and slot [2] stays 0,
                ' unless the cumulative check below trims it.
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mVALOR(1) = mVALOR(0)
                    mVALOR(3) = mVALOR(0)
                Else
                    If mVALOR(0) / 2 <= mexento Then
                        mVALOR(1) = mVALOR(0) / 2
                        mVALOR(2) = mVALOR(0) / 2
                        mVALOR(3) = mVALOR(0) / 2

                    Else
                        mVALOR(1) = mexento
                        mVALOR(2) = mVALOR(0) - mexento
                        mVALOR(3) = mexento
                    End If
                End If
                ' Limits the exempt part to whatever room AcumEx leaves under the cap. Example:
                ' cap 500, AcumEx 200, exempt 500 gives 700 > 500, so exempt becomes 300, taxable
                ' becomes 1700 and the running amount is set to the cap. A negative remainder is
                ' clamped to 0, which makes the whole total taxable.
                If AcumEx + mVALOR(3) > mexento Then
                    mVALOR(1) = mexento - AcumEx
                    If mVALOR(1) < 0 Then mVALOR(1) = 0
                    mVALOR(2) = mVALOR(0) - mVALOR(1)
                    mVALOR(3) = mexento
                Else
                    mVALOR(3) = AcumEx + mVALOR(3)
                End If
            End If
            SUB_DESCANSO_ = mVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the number of exempt units comes from Dias and the
    ''' nExentos argument is replaced.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        'FUNCION ESPECIALIZADA PARA EL CALCULO DE UN FESTIVO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim msalario_exento As Double
        Dim mexento As Double
        Dim mVALOR(4) As Double
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO

            If Dias > 0 Then
                msalario_exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds Dias up to a whole count: 2.5 truncates to 2 and has a fraction, so it
                ' becomes 3; 2.0 stays 2. The cap therefore grows by one base*5 for each started
                ' day.
                nExentos = IIf(Dias - Truncate(CDec(Dias)) > 0, Truncate(CDec(Dias)) + 1, Truncate(CDec(Dias)))

                mexento = msalario_exento * 5 * nExentos
                mVALOR(0) = mTRABAJADOR_.SueldoDiario * 2 * Dias
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mVALOR(1) = mVALOR(0)
                    mVALOR(3) = mVALOR(0)
                Else
                    If mVALOR(0) / 2 <= mexento Then
                        mVALOR(1) = mVALOR(0) / 2
                        mVALOR(2) = mVALOR(0) / 2
                        mVALOR(3) = mVALOR(0) / 2

                    Else
                        mVALOR(1) = mexento
                        mVALOR(2) = mVALOR(0) - mexento
                        mVALOR(3) = mexento
                    End If
                End If
                If AcumEx + mVALOR(3) > mexento Then
                    mVALOR(1) = mexento - AcumEx
                    If mVALOR(1) < 0 Then mVALOR(1) = 0
                    mVALOR(2) = mVALOR(0) - mVALOR(1)
                    mVALOR(3) = mexento
                Else
                    mVALOR(3) = AcumEx + mVALOR(3)
                End If
            End If
            SUB_FESTIVO_ = mVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise the Total already in the item is kept. The amount
    ''' is added to "PGR1" on every call, so a second call for the same worker counts it twice. The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'FUNCION QUE CALCULA EL CONCEPTO "10A"
        Try

            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento


            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        Finally

        End Try

    End Function 'p_10A_HorasDobles
    ''' <summary>
    ''' Only runs when 10C is captured. Cap1 is scaled by a seventh of the daily wage, doubled.
    ''' Example: Cap1 3 and SueldoDiario 700 give 3*100*2 = 600. The exempt cap is a single base*5,
    ''' not multiplied by days.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'FUNCION QUE CALCULA EL CONCEPTO "10C"
        Try

            Dim mPERIODO_ = mPERIODO
            With mCONCEPTOS
                If .Item("10C").Capturado = True Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim msalario_exento_ As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mexento_ As Double = msalario_exento_ * 5
                    If .Item("10C").Total <> 0 Then
                        ' Unlike the SUB_ helpers, this compares the wage with the chosen base
                        ' (UMA or minimum). At or below it, the whole amount is exempt.
                        If mTRABAJADOR.SueldoDiario <= msalario_exento_ Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else

                            If .Item("10C").Total / 2 <= mexento_ Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = mexento_
                                .Item("10C").Gravado = .Item("10C").Total - mexento_
                            End If

                            ' CV is the exempt amount already recorded on items 10, 17 and 18, so
                            ' those must be computed before this method to take effect. When CV
                            ' exceeds the cap, Max(cap - CV, 0) is always 0 and all of 10C becomes
                            ' taxable. When CV is at or below the cap, the exempt part computed
                            ' above is kept.
                            Dim CV As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If CV > mexento_ Then .Item("10C").Exento = Max(mexento_ - CV, 0)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                        End If
                        ' Both accumulators are added to rather than assigned, and only when Total
                        ' is nonzero.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        Finally

        End Try

    End Function 'p_10C_HORAS_EXTRAS_FIJAS_
    ''' <summary>
    ''' Same pattern as 10A: captured Cap1 replaces Total, the amount is added to "PGR1", and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FUNCION QUE CALCULA EL CONCEPTO "12"
        Try

            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("12").Capturado = True Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento


            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        Finally

        End Try

    End Function 'p_12_COMPENSACION_SALARIO_
    ''' <summary>
    ''' Total is reset to 0 before the company check. For workers outside companies "001" to "005",
    ''' only that reset happens and Exento and Gravado keep their earlier values.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'FUNCION QUE CALCULA EL CONCEPTO "13"
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim msalario_exento As Double
        Dim m13_TOPE As Double
        Dim mDIAs As Integer
        Dim mdiaspromedio_ As Double
        Dim m13_TOTAL As Double
        Dim mporc13 As Double
        Dim mtope As String
        Dim mUMA As String
        Dim mvac_Total_ As Double = 0
        Dim mAustentismo_ As Double = 0
        Dim mNO_PAGA_COMP_EJE As Boolean = False
        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            ' The base chosen here feeds only the cap of the computed amount further down.
            msalario_exento = IIf(mCONCEPTOS_.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mDIAs = mPERIODO_.Dias
            m13_TOTAL = 0
            mCONCEPTOS_.Item("13").Total = m13_TOTAL
            If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "002" Or mTRABAJADOR_.ClaveCompania.Trim = "003" Or mTRABAJADOR_.ClaveCompania.Trim = "004" Or mTRABAJADOR_.ClaveCompania.Trim = "005" Then


                ' Cases: captured with a nonzero Cap1 pays Cap1 as given. Captured with Cap1 0 and
                ' Cap3 = 1 falls through to the computed amount. Captured with Cap1 0 and any
                ' other Cap3 pays 0. Not captured also falls through to the computed amount.
                If mCONCEPTOS("13").Capturado = True Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        m13_TOTAL = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            mNO_PAGA_COMP_EJE = True
                        Else
                            m13_TOTAL = 0
                            mCONCEPTOS("13").Total = m13_TOTAL
                        End If
                    End If
                Else
                    mNO_PAGA_COMP_EJE = True
                End If



                If mNO_PAGA_COMP_EJE Then
                    Dim mREG_DATOSEXTRAS As DataRow()
                    ' Looks up the worker's extra-data row by trimmed key, doubling single quotes
                    ' so the key can sit inside the Select filter's quoted literal. With no row,
                    ' or a DBNull COMP_EJECUTIVA, the flag stays False and the total remains 0.
                    mREG_DATOSEXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "'")
                    Dim msalario_variable_ As Boolean = False
                    If mREG_DATOSEXTRAS.Length > 0 Then
                        msalario_variable_ = IIf(Not IsDBNull(mREG_DATOSEXTRAS(0).Item("COMP_EJECUTIVA")), mREG_DATOSEXTRAS(0).Item("COMP_EJECUTIVA"), False)

                    End If

                    If msalario_variable_ Then
                        ' Exit Function skips the Exento and Gravado assignments at the end, so
                        ' for these workers Total is left at 0 and the other two fields keep their
                        ' earlier values.
                        If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR_.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR_.ClavePuesto.Trim) Then Exit Function
                        mdiaspromedio_ = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total
                        mvac_Total_ = mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("DPEND").Total
                        mAustentismo_ = mCONCEPTOS_("DAUS").Total
                        ' The days used are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                        ' DIASO, floored at 0. The value assigned two lines above is replaced
                        ' here.
                        mdiaspromedio_ = mCONCEPTOS_("DVIG").Total + mvac_Total_ - mAustentismo_
                        mdiaspromedio_ += mCONCEPTOS_("DIASO").Total
                        If mdiaspromedio_ <= 0 Then mdiaspromedio_ = 0
                        mporc13 = 0.13#

                        ' Reduces to base*1.3 per day. Example: a base of 100 and 15 days give a
                        ' cap of 1950. A SueldoDiario of 1200 gives 1200*0.13*15 = 2340, which is
                        ' cut to 1950 and stored in both Cap2 and Total.
                        m13_TOPE = msalario_exento * 10 * 30 * mporc13 / 30 * mdiaspromedio_

                        m13_TOTAL = mTRABAJADOR_.SueldoDiario * mporc13 * mdiaspromedio_
                        If m13_TOTAL > m13_TOPE Then m13_TOTAL = m13_TOPE
                        mCONCEPTOS_.Item("13").Cap2 = m13_TOTAL
                        mCONCEPTOS_.Item("13").Total = m13_TOTAL
                    End If

                End If

                ' Whatever was paid, by capture or by computation, is reported as fully taxable.
                mCONCEPTOS_.Item("13").Exento = 0
                mCONCEPTOS_.Item("13").Gravado = m13_TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        Finally

        End Try

    End Function 'p_13_COMPENSACION_EJECUTIVA_

    ''' <summary>
    ''' Same pattern as 10A for item 13A: a captured Cap1 replaces Total, the amount is added to
    ''' "PGR1", and it is fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FUNCION QUE CALCULA EL CONCEPTO "13A"
        Try

            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("13A").Capturado = True Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento


            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        Finally

        End Try

    End Function 'p_13A_COMPENSACION_EJECUTIVA_
    ''' <summary>
    ''' Uses a nonzero Cap1 instead of Capturado to decide whether to replace Total. With Cap1 at 0
    ''' the existing Total is kept, and either way it is added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Total is Cap1 days at double the daily wage, plus Cap2 as an extra amount. Example: Cap1 1,
    ''' SueldoDiario 400 and Cap2 50 give 850. Total is recomputed here rather than kept from
    ''' earlier, and the result is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("15").Capturado = True Then
                If mCONCEPTOS_.Item("15").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("15").Total = mCONCEPTOS_.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCEPTOS_.Item("15").Total = 0
                End If
            Else
                mCONCEPTOS_.Item("15").Total = mCONCEPTOS_.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            mCONCEPTOS_.Item("15").Total += mCONCEPTOS_.Item("15").Cap2
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("15").Total
            mCONCEPTOS_.Item("15").Exento = 0
            mCONCEPTOS_.Item("15").Gravado = mCONCEPTOS_.Item("15").Total - mCONCEPTOS_.Item("15").Exento


        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' When captured, a nonzero Cap1 is taken as days of daily wage; otherwise Cap2 is the amount.
    ''' When not captured, the existing Total is kept. The whole amount is exempt, and it is not
    ''' added to "PGR1" or "EXEN".
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR_.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, then Cap2 is added onto whatever Total holds, so without a
    ''' capture Cap2 is added onto the earlier Total. The result goes into "PGR1" and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("16A").Capturado = True Then .Item("16A").Total = .Item("16A").Cap1

                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same flow as 16A: captured Cap1 replaces Total, Cap2 is added on, the sum goes into "PGR1"
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("16B").Capturado = True Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same flow as 16A: captured Cap1 replaces Total, Cap2 is added on, the sum goes into "PGR1"
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                If .Item("17B").Capturado = True Then .Item("17B").Total = .Item("17B").Cap1

                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double pay plus Cap2, whether or not the item is
    ''' captured.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim mPERIODO_ = mPERIODO
            Dim nMONTO_ As Double = IIf(mCONCEPTOS_.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCONCEPTOS_.Item("17").Total = (mCONCEPTOS_.Item("17").Cap1 * mTRABAJADOR_.SueldoDiario * 2) + mCONCEPTOS_.Item("17").Cap2
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("17").Total
            mCONCEPTOS_.Item("17").Exento = 0
            ' Half of the total is exempt, capped at base*5 for fewer than 2 days and base*10
            ' otherwise. Example: with a base of 100, Cap1 3 and SueldoDiario 600 give a total of
            ' 3600; half (1800) exceeds 1000, so exempt is 1000 and taxable is 2600.
            If mCONCEPTOS_.Item("17").Cap1 < 2 Then
                If mCONCEPTOS_.Item("17").Total / 2 > nMONTO_ * 5 Then
                    mCONCEPTOS_.Item("17").Exento = nMONTO_ * 5
                Else
                    mCONCEPTOS_.Item("17").Exento = mCONCEPTOS_.Item("17").Total / 2
                End If
            Else
                If mCONCEPTOS_.Item("17").Total / 2 > nMONTO_ * 10 Then
                    mCONCEPTOS_.Item("17").Exento = nMONTO_ * 10
                Else
                    mCONCEPTOS_.Item("17").Exento = mCONCEPTOS_.Item("17").Total / 2
                End If
            End If
            ' EX17 is assigned rather than added to, so it holds only this calculation's exempt
            ' amount.
            mCONCEPTOS_.Item("EX17").Total = mCONCEPTOS_.Item("17").Exento

            mCONCEPTOS_.Item("17").Gravado = mCONCEPTOS_.Item("17").Total - mCONCEPTOS_.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same rules as the 17 method, applied to item 18: double pay for Cap1 days plus Cap2, and
    ''' half exempt up to base*5 or base*10.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim mPERIODO_ = mPERIODO
            Dim nMONTO_ As Double = IIf(mCONCEPTOS_.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOS_.Item("18").Total = (mCONCEPTOS_.Item("18").Cap1 * mTRABAJADOR_.SueldoDiario * 2) + mCONCEPTOS_.Item("18").Cap2
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("18").Total
            mCONCEPTOS_.Item("18").Exento = 0
            ' Example: with a base of 100, Cap1 1 and SueldoDiario 300 give a total of 600; half
            ' (300) is under 500, so exempt and taxable are both 300.
            If mCONCEPTOS_.Item("18").Cap1 < 2 Then
                If mCONCEPTOS_.Item("18").Total / 2 > nMONTO_ * 5 Then
                    mCONCEPTOS_.Item("18").Exento = nMONTO_ * 5
                Else
                    mCONCEPTOS_.Item("18").Exento = mCONCEPTOS_.Item("18").Total / 2
                End If
            Else
                If mCONCEPTOS_.Item("18").Total / 2 > nMONTO_ * 10 Then
                    mCONCEPTOS_.Item("18").Exento = nMONTO_ * 10
                Else
                    mCONCEPTOS_.Item("18").Exento = mCONCEPTOS_.Item("18").Total / 2
                End If
            End If

            ' EX18 is overwritten with this result, and 10C later reads item 18's Exento.
            mCONCEPTOS_.Item("EX18").Total = mCONCEPTOS_.Item("18").Exento
            mCONCEPTOS_.Item("18").Gravado = mCONCEPTOS_.Item("18").Total - mCONCEPTOS_.Item("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        Finally

        End Try

    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim ua As Double
        Dim nMONTO_ As Double
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            With mCONCEPTOS
                ' When none of the three conditions holds, nothing in item 19 is touched.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    ' Cap2 takes precedence over Cap1 and skips the exclusion checks below. Total
                    ' is days * SueldoDiario * PrimaDominical, and the exempt part is capped at
                    ' one base per day. Example: Cap2 2, SueldoDiario 500, a PrimaDominical of
                    ' 0.25 and a base of 100 give a total of 250, exempt 200 and taxable 50.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                        ' This concept picks its base from the boolean Exento_UMA instead of the
                        ' AplicaUma text used elsewhere.
                        nMONTO_ = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > nMONTO_ * .Item("19").Cap2 Then
                            .Item("EX19").Total = nMONTO_ * .Item("19").Cap2
                            .Item("19").Exento = nMONTO_ * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' The exclusion lists are matched as substrings of the key wrapped in
                        ' commas, so each list entry must itself be surrounded by commas. For
                        ' example, ",A,B," matches ",B,". An excluded worker gets Capturado
                        ' cleared and leaves before Total is set, so the earlier Total remains.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR_.TipoTrabajador.Trim & ",") Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR_.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR_.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If
                        ' A worker with Sunday as either rest day is excluded the same way.
                        If mTRABAJADOR_.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR_.Descanso2.Trim = "DOMINGO" Then

                            .Item("19").Capturado = False
                            GoTo salida
                        End If
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                        nMONTO_ = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > nMONTO_ * .Item("19").Cap1 Then
                            .Item("EX19").Total = nMONTO_ * .Item("19").Cap1
                            .Item("19").Exento = nMONTO_ * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        Finally

        End Try
' Reached only by the exclusion jumps above. It leaves the Try block and ends the function without
' writing any amounts.
salida:
    End Function

End Class
