' Calculates payroll concepts for one worker: overtime, compensations, worked holidays and rest
' days, a refund and Sunday premium. Each routine reads captured inputs (Cap1, Cap2, Cap3,
' Capturado) from a concept collection keyed by concept code, and writes that concept's Total,
' Exento and Gravado back into the same collection. Several routines also add into shared
' accumulator concepts (PGR1, EX10, EXEN) or overwrite per-concept exempt totals (EX17, EX18,
' EX19), so each one should run once per calculation. p_10C reads the exempt amounts of 10, 17 and
' 18, so it sees current values only when those are computed first. Exempt caps are multiples of a
' daily base, either gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, chosen per concept.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

#Region "Subs y Funciones"
    ''' <summary>
    ''' Returns a five-slot array: (0) gross pay of Dias at double daily salary, (1) exempt part for
    ''' this call, (2) taxable part, (3) running exempt total including AcumEx; slot 4 is not
    ''' written here. The cap is 5 times the daily base per nExentos. Example: salary 300 above the
    ''' minimum, Dias 1.5, base 100, nExentos 2 gives cap 1000 and gross 900; half is 450, so (1),
    ''' (2) and (3) are 450. With AcumEx 700, 700 + 450 passes 1000, so (1) drops to 300 and (3)
    ''' becomes 1000. With Dias of zero or less, every slot stays 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim Exento As Double
        Dim ExentoAreas As Double
        Dim Total(4) As Double
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            If Dias > 0 Then
                Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ExentoAreas = Exento * 5 * nExentos
                Total(0) = oTRABAJADOR.SueldoDiario * 2 * Dias
                ' Workers at or below the minimum daily wage have the whole gross marked exempt,
                ' and the taxable slot stays 0.
                If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Total(1) = Total(0)
                    Total(3) = Total(0)
                Else
                    If Total(0) / 2 <= ExentoAreas Then
                        Total(1) = Total(0) / 2
                        Total(2) = Total(0) / 2
                        Total(3) = Total(0) / 2
                    Else
                        Total(1) = ExentoAreas
                        Total(2) = Total(0) - ExentoAreas
                        Total(3) = ExentoAreas
                    End If
                End If
                ' Clamps against exemption already used by earlier calls, and never lets this
                ' call's exempt amount go below zero.
                If (AcumEx + Total(3)) > ExentoAreas Then
                    Total(1) = ExentoAreas - AcumEx
                    If Total(1) < 0 Then Total(1) = 0
                    Total(3) = ExentoAreas
                Else
                    Total(3) = (AcumEx + Total(3))
                End If
            End If
            Return Total
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the caller's nExentos is ignored. It is rebuilt from
    ''' Dias, so the exemption count comes from the day count itself.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim Exento As Double
        Dim ExentoAreas As Double
        Dim Total(4) As Double
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            If Dias > 0 Then
                Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds a fractional Dias up: 2.5 gives 3 and 2 stays 2. A partial last day
                ' therefore earns a full day of exemption cap.
                nExentos = IIf(Dias - Math.Truncate(CDec(Dias)) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))  'SE REDEFINE EL PROCESO DE DEFINICION PARA METER EN FORMA CLARA LOS EXENTOS DEL ULTIMO DIA PARCIAL PERIODO Dias.
                ExentoAreas = Exento * 5 * nExentos
                Total(0) = oTRABAJADOR.SueldoDiario * 2 * Dias
                If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Total(1) = Total(0)
                    Total(3) = Total(0)
                Else
                    If Total(0) / 2 <= ExentoAreas Then
                        Total(1) = Total(0) / 2
                        Total(2) = Total(0) / 2
                        Total(3) = Total(0) / 2
                    Else
                        Total(1) = ExentoAreas
                        Total(2) = Total(0) - ExentoAreas
                        Total(3) = ExentoAreas
                    End If
                End If
                If (AcumEx + Total(3)) > ExentoAreas Then
                    Total(1) = ExentoAreas - AcumEx
                    If Total(1) < 0 Then Total(1) = 0
                    Total(3) = ExentoAreas
                Else
                    Total(3) = (AcumEx + Total(3))
                End If
            End If
            Return Total
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Concept 10A is fully taxable. A captured Cap1 replaces Total; otherwise the Total already in
    ''' the collection is kept. The amount is added into PGR1, so a second call would add it again.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime is paid at double rate on a seventh of daily salary per Cap1 unit. Example:
    ''' Cap1 3 and salary 350 give 3 × 50 × 2 = 300. Nothing is computed unless 10C was captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ExentoUma As Double
        Dim TopeExento As Double
        Dim AcumEx As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO

        Try
            oPERIODO = mPERIODO
            With mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (oTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' The daily base is UMA when AplicaUma is "SI", otherwise the minimum wage.
                    ' The cap is five times that base.
                    ExentoUma = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TopeExento = ExentoUma * 5
                    If .Item("10C").Total <> 0 Then
                        ' Here the salary is compared with the chosen base, so under UMA a salary
                        ' at or below UMA is fully exempt.
                        If oTRABAJADOR.SueldoDiario <= ExentoUma Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= TopeExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = TopeExento
                                .Item("10C").Gravado = .Item("10C").Total - TopeExento
                            End If
                            ' The exempt amounts of 10, 17 and 18 must already hold this period's
                            ' values, so p_17 and p_18 have to run before this routine. If the sum
                            ' is over the cap, all of 10C becomes taxable; there is no partial
                            ' remainder.
                            AcumEx = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If AcumEx > TopeExento Then
                                ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' The exempt part is added to both exempt accumulators, but 10C is not
                        ' added to PGR1, unlike 10A.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 follows the same captured-amount pattern as 10A: Cap1 overrides Total, PGR1
    ''' accumulates it, and the concept is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 applies only to the company keys listed below; for any other company, Total is
    ''' zeroed and Exento and Gravado are not touched. A captured nonzero Cap1 is used as a fixed
    ''' amount. A captured zero Cap1 with Cap3 = 1, or no capture at all, triggers the computed
    ''' amount. A captured zero Cap1 with any other Cap3 gives 0.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim ExentoIMSS As Double
        Dim TopeExento As Double
        Dim DiasPeriodo As Integer
        Dim Monto As Double
        Dim DiasTrab As Double
        Dim DiasAcum As Double
        Dim AcumEx As Double = 0
        Dim DiasVac As Double = 0
        Dim ValePrima As Double = 0
        Dim FondoBs As Boolean = False

        Try
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            ExentoIMSS = IIf(oCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            DiasPeriodo = oPERIODO.Dias

            ' Total is reset before any branch, so a skipped or excluded worker ends with 0 rather
            ' than a leftover value.
            Monto = 0
            mCONCEPTOS.Item("13").Total = Monto

            If oTRABAJADOR.ClaveCompania.Trim = "001" Or oTRABAJADOR.ClaveCompania.Trim = "002" Or oTRABAJADOR.ClaveCompania.Trim = "003" _
                    Or oTRABAJADOR.ClaveCompania.Trim = "004" Or oTRABAJADOR.ClaveCompania.Trim = "005" Then

                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        Monto = mCONCEPTOS.Item("13").Total
                    Else
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            FondoBs = True
                        Else
                            Monto = 0
                            mCONCEPTOS.Item("13").Total = Monto
                        End If
                    End If
                Else : FondoBs = True
                End If


                If FondoBs Then
                    ' Looks up the worker in the extra-data table; single quotes in the key are
                    ' doubled so the Select filter string stays valid. A missing row or a null
                    ' COMP_EJECUTIVA flag leaves the computed amount at 0.
                    Dim drAsis() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = " & "'" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim oCompEjecutiva As Boolean = False
                    If drAsis.Length > 0 Then
                        oCompEjecutiva = IIf(Not IsDBNull(drAsis(0).Item("COMP_EJECUTIVA")), drAsis(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If oCompEjecutiva Then
                        ' The parameter lists are comma-separated. Spaces are stripped and both
                        ' the list and the key are wrapped in commas, so only whole keys match.
                        ' Exiting here skips setting Exento and Gravado, leaving Total at 0 from
                        ' the reset.
                        If oTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                        If oTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                        DiasTrab = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("SEPD").Total
                        DiasVac = oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DPEND").Total
                        ValePrima = oCONCEPTOS.Item("DAUS").Total
                        ' Final day count is DVIG + DVAC + DIASC + DPEND - DAUS + DIASO, floored
                        ' at 0 so absences can't make the amount negative.
                        DiasTrab = oCONCEPTOS.Item("DVIG").Total + DiasVac - ValePrima
                        DiasTrab += oCONCEPTOS.Item("DIASO").Total

                        If DiasTrab <= 0 Then DiasTrab = 0

                        Dim Porcentaje As Double = 0.13
                        ' The cap works out to base × 1.3 per day. Example: base 100 and 15 days
                        ' give a cap of 1950; salary 2000 gives 260 × 15 = 3900, so the amount is
                        ' cut to 1950. The computed amount is also stored in Cap2.
                        TopeExento = ExentoIMSS * 10 * 30 * 0.13 / 30 * DiasTrab
                        Monto = (oTRABAJADOR.SueldoDiario * 0.13) * DiasTrab
                        If Monto > TopeExento Then Monto = TopeExento
                        oCONCEPTOS.Item("13").Cap2 = Monto
                        oCONCEPTOS.Item("13").Total = Monto
                    End If
                End If

                ' The whole amount is taxable, whether it was captured or computed.
                oCONCEPTOS.Item("13").Exento = 0
                oCONCEPTOS.Item("13").Gravado = Monto
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13A uses the same captured-amount, fully taxable pattern as 12 and adds to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the sibling routines, this tests Cap1 for nonzero instead of Capturado. A zero Cap1
    ''' keeps whatever Total was already present, and that value still goes into PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts pay Cap1 × double daily salary, plus any Cap2 amount. Example: Cap1 2, salary
    ''' 400 and Cap2 50 give 1650. A captured zero Cap1 gives 0 before Cap2 is added.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken as days of salary; if Cap1 is zero, Cap2 is used as a direct
    ''' amount. Without capture the existing Total is kept. The result is fully exempt and is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("16").Capturado Then
                If oCONCEPTOS.Item("16").Cap1 <> 0 Then
                    oCONCEPTOS.Item("16").Total = oCONCEPTOS.Item("16").Cap1 * oTRABAJADOR.SueldoDiario
                Else
                    oCONCEPTOS.Item("16").Total = oCONCEPTOS.Item("16").Cap2
                End If
            End If
            oCONCEPTOS.Item("16").Exento = oCONCEPTOS.Item("16").Total
            oCONCEPTOS.Item("16").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16A: a captured Cap1 sets the base, and Cap2 is always added on top before the PGR1
    ''' accumulation; fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16B uses the same Cap1-plus-Cap2 pattern as 16A, also added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17B uses the same Cap1-plus-Cap2 pattern, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked holidays pay Cap1 days at double salary plus Cap2, whether or not Capturado is set.
    ''' Half the total is exempt, capped at 5 times the base when Cap1 is under 2 and 10 times
    ''' otherwise. Example: Cap1 1, salary 600, base 100 give 1200; half is 600, above 500, so
    ''' Exento is 500 and Gravado is 700.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim ExentoUMA As Double
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            ExentoUMA = IIf(oCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            oCONCEPTOS.Item("17").Total = (oCONCEPTOS.Item("17").Cap1 * oTRABAJADOR.SueldoDiario) * 2 + oCONCEPTOS.Item("17").Cap2
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("17").Total
            oCONCEPTOS.Item("17").Exento = 0
            If oCONCEPTOS.Item("17").Cap1 < 2 Then
                If oCONCEPTOS.Item("17").Total / 2 > ExentoUMA * 5 Then
                    oCONCEPTOS.Item("17").Exento = ExentoUMA * 5
                Else
                    oCONCEPTOS.Item("17").Exento = oCONCEPTOS.Item("17").Total / 2
                End If
            Else
                If oCONCEPTOS.Item("17").Total / 2 > ExentoUMA * 10 Then
                    oCONCEPTOS.Item("17").Exento = ExentoUMA * 10
                Else
                    oCONCEPTOS.Item("17").Exento = oCONCEPTOS.Item("17").Total / 2
                End If
            End If
            ' EX17 is overwritten, not accumulated. p_10C reads the 17 exempt amount set here.
            oCONCEPTOS.Item("EX17").Total = oCONCEPTOS.Item("17").Exento
            oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days worked use the same formula and caps as p_17 on concept 18. The result goes into
    ''' EX18 and feeds the accumulated check in p_10C.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim ExentoUMA As Double
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            ExentoUMA = IIf(oCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            oCONCEPTOS.Item("18").Total = oCONCEPTOS.Item("18").Cap1 * oTRABAJADOR.SueldoDiario * 2 + oCONCEPTOS.Item("18").Cap2
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("18").Total
            oCONCEPTOS.Item("18").Exento = 0
            If oCONCEPTOS.Item("18").Cap1 < 2 Then
                If oCONCEPTOS.Item("18").Total / 2 > ExentoUMA * 5 Then
                    oCONCEPTOS.Item("18").Exento = ExentoUMA * 5
                Else
                    oCONCEPTOS.Item("18").Exento = oCONCEPTOS.Item("18").Total / 2
                End If
            Else
                If oCONCEPTOS.Item("18").Total / 2 > ExentoUMA * 10 Then
                    oCONCEPTOS.Item("18").Exento = ExentoUMA * 10
                Else
                    oCONCEPTOS.Item("18").Exento = oCONCEPTOS.Item("18").Total / 2
                End If
            End If
            oCONCEPTOS.Item("EX18").Total = oCONCEPTOS.Item("18").Exento
            oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium is days × daily salary × gPARAMS02.PrimaDominical, exempt up to one daily
    ''' base per day. Cap2 days take priority over Cap1. If both are zero, nothing is changed even
    ''' when Capturado is set. Example: Cap1 2, salary 400 and factor 0.25 give 200; with base 100
    ''' the cap is 200, so all of it is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ExentoUMA As Double
        Dim DiasExento As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("19").Cap1 <> 0 Or oCONCEPTOS.Item("19").Cap2 <> 0 Or oCONCEPTOS.Item("19").Capturado Then
                If oCONCEPTOS.Item("19").Cap2 <> 0 Then ' se trata de dias proposicionales y hay que ponerlos exentos en su totalidad
                    oCONCEPTOS.Item("19").Total = oCONCEPTOS.Item("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ExentoUMA = IIf(oCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If oCONCEPTOS.Item("19").Total > ExentoUMA * oCONCEPTOS.Item("19").Cap2 Then
                        oCONCEPTOS.Item("EX19").Total = ExentoUMA * oCONCEPTOS.Item("19").Cap2
                        oCONCEPTOS.Item("19").Exento = ExentoUMA * oCONCEPTOS.Item("19").Cap2
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    Else
                        oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    End If
                ElseIf oCONCEPTOS.Item("19").Cap1 <> 0 Then  'se trata de incidencias
                    ' The key is searched as ",KEY," inside the raw parameter string, so a match
                    ' needs commas on both sides of the key in that string. On any exclusion
                    ' below, Capturado is cleared and the totals are left as they were.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        oCONCEPTOS.Item("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        oCONCEPTOS.Item("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then
                        oCONCEPTOS.Item("19").Capturado = False : Exit Function
                    End If
                    ' Workers whose first or second rest day is Sunday get no premium for
                    ' incidence days.
                    If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        oCONCEPTOS.Item("19").Capturado = False : Exit Function
                    End If

                    oCONCEPTOS.Item("19").Total = oCONCEPTOS.Item("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ExentoUMA = IIf(oCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If oCONCEPTOS.Item("19").Total > ExentoUMA * oCONCEPTOS.Item("19").Cap1 Then
                        oCONCEPTOS.Item("EX19").Total = ExentoUMA * oCONCEPTOS.Item("19").Cap1
                        oCONCEPTOS.Item("19").Exento = ExentoUMA * oCONCEPTOS.Item("19").Cap1
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    Else
                        oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
